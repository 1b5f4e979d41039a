Namespace Tormevo.Model
    ''' <summary>
    ''' A forecast component that projects participation from its trend month by month.
    ''' </summary>
    Public Class ForecastComponentParticipationTrendByMonth
        Inherits ForecastComponentBaseClass

        Public Shared Function GetAllParticipationTrendByMonthForecastComponents() As List(Of ForecastComponentParticipationTrendByMonth)
            Return DataServicesFactory.GetFinanceDataService().GetAllForecastComponentParticipationTrendByMonths()
        End Function

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        Public Shared Function DeleteForecastComponentParticipationTrendByMonthbyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentParticipationTrendByMonth(ID)
        End Function
    End Class
End Namespace
