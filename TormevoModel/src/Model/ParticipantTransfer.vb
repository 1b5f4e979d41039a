Namespace Tormevo.Model
    ''' <summary>
    ''' Participant Transfer record, as the view models read it.
    ''' </summary>
    Public Class ParticipantTransfer
    End Class
End Namespace
