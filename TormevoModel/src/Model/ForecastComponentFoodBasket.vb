Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food basket record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodBasket
        Inherits ForecastComponentBaseClass

        Public Property EndDate As Date
        Public Property StartDate As Date


        ''' <summary>Saves the basket with its ForecastComponent; a new one takes its IDs.</summary>
        Public Sub Save()
            Dim Saved = DataServicesFactory.GetFinanceDataService().SaveForecastComponentFoodBasket(Me)
            ID = Saved.ID
            ForecastComponentID = Saved.ForecastComponentID
            ForecastComponent = Saved.ForecastComponent
        End Sub
    End Class

End Namespace
