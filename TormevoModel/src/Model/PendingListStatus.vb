Namespace Tormevo.Model
    ''' <summary>
    ''' Pending List Status record, as the view models read it.
    ''' </summary>
    Public Class PendingListStatus
        Inherits ModelBase

        Public Property Name As String
        Public Property DisplayOrder As Integer
    End Class
End Namespace
