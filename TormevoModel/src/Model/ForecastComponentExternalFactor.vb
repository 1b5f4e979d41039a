Namespace Tormevo.Model
    ''' <summary>
    ''' A forecast component for a factor outside the program (an economic change, a policy) that moves participation or cost.
    ''' </summary>
    Public Class ForecastComponentExternalFactor
        Inherits ForecastComponentBaseClass

        Public Shared Function GetForecastComponentExternalFactors() As List(Of ForecastComponentExternalFactor)
            Return DataServicesFactory.GetFinanceDataService().GetAllForecastComponentExternalFactors()
        End Function

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        Public Shared Function DeleteForecastComponentExternalFactorbyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentExternalFactor(ID)
        End Function
    End Class
End Namespace
