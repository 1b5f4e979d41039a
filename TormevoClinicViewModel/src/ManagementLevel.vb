''' <summary>
''' Plain data holder pairing an integer ID with a name.
''' </summary>
Public Class ManagementLevel

    Public Property ID As Integer
    Public Property Name As String

End Class
