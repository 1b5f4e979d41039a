Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food prescription record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodPrescription
        Inherits ModelBase

        Public Property AdjustedPrice As Decimal
        Public Property CurrentPrice As Decimal
        Public Property FoodClassificationID As Integer
        Public Property FoodClassificationName As String
        Public Property ForecastComponentFoodBasketID As Integer
        Public Property ParticipationPercent As Decimal


        ''' <summary>The default food packages new baskets start from (those of no basket).</summary>
        Public Shared Function GetDefaultFoodBasket(StateAgencyID As Integer) As List(Of ForecastComponentFoodPrescription)
            Return GetByFoodBasketComponentID(0, StateAgencyID)
        End Function

        ''' <summary>
        ''' The basket's rows. Baskets and their rows hold no state agency (the basket screen saves them with
        ''' the basket ID only), so StateAgencyID does not narrow them.
        ''' </summary>
        Public Shared Function GetByFoodBasketComponentID(ForecastComponentFoodBasketID As Integer, StateAgencyID As Integer) As List(Of ForecastComponentFoodPrescription)
            Return DataServicesFactory.GetFinanceDataService().GetForecastComponentFoodPrescriptions(ForecastComponentFoodBasketID)
        End Function

        Public Shared Sub SaveList(Prescriptions As List(Of ForecastComponentFoodPrescription))
            DataServicesFactory.GetFinanceDataService().SaveForecastComponentFoodPrescriptions(Prescriptions)
        End Sub
    End Class

End Namespace
