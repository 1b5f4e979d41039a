Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Communication record, as the view models read it.
    ''' </summary>
    Public Class VendorCommunication
        Public Property Status As String
        Public Property DeliveryTypeID As Integer
    End Class
End Namespace
