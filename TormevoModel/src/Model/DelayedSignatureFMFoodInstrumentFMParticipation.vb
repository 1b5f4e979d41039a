Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature fm food instrument fm participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFMFoodInstrumentFMParticipation
        Inherits ModelBase

    End Class

End Namespace
