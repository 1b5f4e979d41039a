Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component rebate contract change record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentRebateContractChange
        Inherits ForecastComponentBaseClass


        Public Property RebateContractID As Integer

        Public Shared Function GetAllRebateContractChangeForecastComponents() As List(Of ForecastComponentRebateContractChange)
            Return DataServicesFactory.GetFinanceDataService().GetAllRebateContractChangeForecastComponents()
        End Function

        ''' <summary>Saves the component with its ForecastComponent; a new one takes its IDs.</summary>
        Public Sub Save()
            Dim Saved = DataServicesFactory.GetFinanceDataService().SaveForecastComponentRebateContractChange(Me)
            ID = Saved.ID
            ForecastComponentID = Saved.ForecastComponentID
            ForecastComponent = Saved.ForecastComponent
        End Sub

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        Public Shared Function DeleteForecastComponentRebateContractChangebyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentRebateContractChange(ID)
        End Function
    End Class

End Namespace
