Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' EBT benefit reconciliation exception lookup item.
    ''' </summary>
    Public Class EBTBenefitReconciliationException
        Inherits LookupBase

        Public Property OutcomeDateTime As Date

        Public Property lkEBTBenefitReconciliationExceptionOutcomeID As Integer?

        Public Property FoodInstrument As Object

        Public Property EBTVoidTransaction As Object
    End Class

End Namespace
