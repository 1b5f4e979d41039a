Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food cost inflation record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodCostInflation
        Inherits ForecastComponentBaseClass

        Public Property DurationInMonths As Integer
        Public Property ForecastComponentFoodCategoryInflations As List(Of ForecastComponentFoodCategoryInflation)
        Public Property OverallInflationRate As Decimal


        Public Shared Function GetAllFoodCostInflationForecastComponents() As List(Of ForecastComponentFoodCostInflation)
            Return DataServicesFactory.GetFinanceDataService().GetAllFoodCostInflationForecastComponents()
        End Function

        ''' <summary>Saves the component (with its ForecastComponent and category rates); a new one takes its IDs.</summary>
        Public Sub Save()
            Dim Saved = DataServicesFactory.GetFinanceDataService().SaveForecastComponentFoodCostInflation(Me)
            ID = Saved.ID
            ForecastComponentID = Saved.ForecastComponentID
            ForecastComponent = Saved.ForecastComponent
        End Sub

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        Public Shared Function DeleteForecastComponentFoodCostInflation(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentFoodCostInflation(ID)
        End Function

        ''' <summary>
        ''' The overall food cost inflation rate estimated from the components defined so far: the average of
        ''' their overall rates (0 while there are none).
        ''' </summary>
        Public Shared Function GetEstimatedOverallInflationRate() As Decimal
            Dim components = GetAllFoodCostInflationForecastComponents()
            If components Is Nothing OrElse components.Count = 0 Then Return 0D
            Return components.Average(Function(c) c.OverallInflationRate)
        End Function
    End Class

End Namespace
