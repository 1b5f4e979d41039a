Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureParticipation
        Inherits ModelBase

    End Class

End Namespace
