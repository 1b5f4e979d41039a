Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor High Risk record, as the view models read it.
    ''' </summary>
    Public Class VendorHighRisk
        Inherits ModelBase

        Public Property ExpirationDate As Date
        Public Property AssignmentComment As String
        Public Property VendorID As Integer
        Public Property EffectiveDate As Date
        Public Property RemovalComment As String
    End Class
End Namespace
