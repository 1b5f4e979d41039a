Namespace Tormevo.Model
    ''' <summary>
    ''' Participation record, as the view models read it.
    ''' </summary>
    Public Class Participation
    End Class
End Namespace
