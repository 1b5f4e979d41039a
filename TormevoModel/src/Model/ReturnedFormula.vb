Namespace Tormevo.Model
    ''' <summary>
    ''' Returned Formula record, as the view models read it.
    ''' </summary>
    Public Class ReturnedFormula
        Inherits ModelBase
        Public Property EBTVoidTransaction As EBTVoidTransaction
        Public Property ReturnedInventoryTransactionID As Integer?
        Public Property IncreasedFormulaIssuance As MidMonthIssuedFormula
        Public Property IssuedInventoryTransactionID As Integer?
        Public Property EBTVoidTransactionID As Integer?
        Public Property ReturnedFormulaIssuedFoodInstruments As New List(Of ReturnedFormulaIssuedFoodInstrument)
        Public Property ReturnedFormulaVoidFoodInstruments As New List(Of ReturnedFormulaVoidFoodInstrument)
        Public Property FoodSubcategoryID As Integer
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer
        Public Property FoodSubCategoryDescription As String

        ''' <summary>The formula return of that ID (a journal entry's ActivityId), with its instruments; Nothing when there is none.</summary>
        Public Shared Function GetReturnedFormula(ID As Integer) As ReturnedFormula
            Return DataServicesFactory.GetFoodDataService().GetReturnedFormula(ID)
        End Function

        ''' <summary>Saves the formula return, with the mid-month formula increase it made when there is one; returns its ID.</summary>
        Public Shared Function AddReturnedFormula(Returned As ReturnedFormula, MidMonthIncrease As MidMonthIssuedFormula) As Integer
            Returned.ID = DataServicesFactory.GetFoodDataService().SaveReturnedFormula(Returned, MidMonthIncrease)
            Return Returned.ID
        End Function

        ''' <summary>The description of the formula (food subcategory) returned to inventory by that inventory transaction; Nothing when no return names it.</summary>
        Public Shared Function GetReturnedFoodSubCategoryDescription(ReturnedInventoryTransactionID As Integer) As String
            Return DataServicesFactory.GetFoodDataService().GetReturnedFoodSubCategoryDescription(ReturnedInventoryTransactionID)
        End Function
    End Class
End Namespace
