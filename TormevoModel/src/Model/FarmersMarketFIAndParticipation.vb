Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market fi and participation: data passed between the view models and the data services.
    ''' </summary>
    Public Class FarmersMarketFIAndParticipation

    End Class

End Namespace
