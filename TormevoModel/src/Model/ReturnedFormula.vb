Namespace Tormevo.Model
    ''' <summary>
    ''' Returned Formula record, as the view models read it.
    ''' </summary>
    Public Class ReturnedFormula
        Public Property EBTVoidTransaction As EBTVoidTransaction
        Public Property ReturnedInventoryTransactionID As Integer?
        Public Property IncreasedFormulaIssuance As MidMonthIssuedFormula
        Public Property IssuedInventoryTransactionID As Integer?
        Public Property EBTVoidTransactionID As Integer?
        Public Property ReturnedFormulaIssuedFoodInstruments As List(Of ReturnedFormulaIssuedFoodInstrument)
        Public Property ReturnedFormulaVoidFoodInstruments As List(Of ReturnedFormulaVoidFoodInstrument)
        Public Property FoodSubcategoryID As Integer
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer
        Public Property FoodSubCategoryDescription As String
    End Class
End Namespace
