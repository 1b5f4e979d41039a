''' <summary>
''' Serializable record of which user checked data out, and when.
''' </summary>
<Serializable()> Public Class DataSyncCheckOutInfo
    Public Username As String
    Public CheckoutDate As Date
End Class
