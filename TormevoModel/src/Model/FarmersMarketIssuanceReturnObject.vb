Namespace Tormevo.Model

    ''' <summary>
    ''' What saving a farmers' market issuance gives back: the IDs of the food instruments and of the
    ''' participations, in the order they were sent (the instruments participation by participation).
    ''' </summary>
    Public Class FarmersMarketIssuanceReturnObject

        Public Property FarmersMarketFoodInstrumentIDs As New List(Of Integer)
        Public Property FarmersMarketParticipationIDs As New List(Of Integer)

    End Class

End Namespace
