Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature farmers market participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFarmersMarketParticipation
        Inherits ModelBase

        Public Property FarmersMarketParticipationToFarmersMarketFoodInstruments As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)

    End Class

End Namespace
