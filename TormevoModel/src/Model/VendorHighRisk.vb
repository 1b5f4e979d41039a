Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor High Risk record, as the view models read it.
    ''' </summary>
    Public Class VendorHighRisk
        Inherits ModelBase

        Public Property ExpirationDate As Date
        Public Property AssignmentComment As String
    End Class
End Namespace
