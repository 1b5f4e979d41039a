Namespace Tormevo.Model
    ''' <summary>
    ''' A forecast component that grows participation by a set rate.
    ''' </summary>
    Public Class ForecastComponentParticipationGrowth
        Inherits ForecastComponentBaseClass

        Public Shared Function GetAllParticipationGrowthForecastComponents() As List(Of ForecastComponentParticipationGrowth)
            Return DataServicesFactory.GetFinanceDataService().GetAllForecastComponentParticipationGrowths()
        End Function
    End Class
End Namespace
