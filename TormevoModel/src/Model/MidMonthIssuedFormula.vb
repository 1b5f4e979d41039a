Namespace Tormevo.Model
    ''' <summary>
    ''' Mid Month Issued Formula record, as the view models read it.
    ''' </summary>
    Public Class MidMonthIssuedFormula
        Inherits ModelBase
        Public Property OriginalFoodSubcategoryID As Integer
        Public Property IncreasedReconstitutedFluidOunce As String
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer
        Public Property NewFoodSubcategoryID As Integer
        Public Property MidMonthIssueDate As Date
    End Class
End Namespace
