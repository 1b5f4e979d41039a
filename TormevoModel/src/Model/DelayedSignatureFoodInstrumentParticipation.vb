Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature food instrument participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFoodInstrumentParticipation
        Inherits ModelBase

    End Class

End Namespace
