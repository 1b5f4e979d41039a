Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market fi and participation: data passed between the view models and the data services.
    ''' </summary>
    Public Class FarmersMarketFIAndParticipation

        Public Property FMFoodInstruments As List(Of FarmersMarketFoodInstrument)
        Public Property Participation As Object

    End Class

End Namespace
