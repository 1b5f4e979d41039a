Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature fm food instrument fm participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFMFoodInstrumentFMParticipation
        Inherits ModelBase

        Public Property DelayedSignatureFarmersMarketParticipation As DelayedSignatureFarmersMarketParticipation
        Public Property FarmersMarketFoodInstrument As FarmersMarketFoodInstrument
        Public Property FarmersMarketFoodInstrumentID As Integer

    End Class

End Namespace
