Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' EBT benefit reconciliation exception lookup item.
    ''' </summary>
    Public Class EBTBenefitReconciliationException
        Inherits LookupBase

        Public Property OutcomeDateTime As Date

        Public Property lkEBTBenefitReconciliationExceptionOutcomeID As Integer?

        Public Property FoodInstrument As FoodInstrument

        Public Property EBTVoidTransaction As EBTVoidTransaction

        ''' <summary>Saves the exception with its outcome; a new one takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetFoodDataService().SaveEBTBenefitReconciliationException(Me)
        End Sub

    End Class

End Namespace
