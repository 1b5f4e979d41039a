Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food basket record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodBasket
        Inherits ModelBase

        Public Property EndDate As Date
        Public Property ForecastComponent As ForecastComponent
        Public Property Name As String
        Public Property StartDate As Date

        Public Property ForecastComponentID As Integer

        ''' <summary>Saves the basket with its ForecastComponent; a new one takes its IDs.</summary>
        Public Sub Save()
            Dim Saved = DataServicesFactory.GetFinanceDataService().SaveForecastComponentFoodBasket(Me)
            ID = Saved.ID
            ForecastComponentID = Saved.ForecastComponentID
            ForecastComponent = Saved.ForecastComponent
        End Sub
    End Class

End Namespace
