Namespace Tormevo.Model
    ''' <summary>
    ''' Regional Area record, as the view models read it.
    ''' </summary>
    Public Class RegionalArea
        Inherits ModelBase

        Public Property DisplayName As String
    End Class
End Namespace
