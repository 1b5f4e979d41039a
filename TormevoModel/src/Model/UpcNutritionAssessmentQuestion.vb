Namespace Tormevo.Model
    ''' <summary>
    ''' Upc Nutrition Assessment Question record, as the view models read it.
    ''' </summary>
    Public Class UpcNutritionAssessmentQuestion
        Inherits ModelBase

        Public Property FoodCategory As FoodCategory
        Public Property QuestionText As String
        Public Property AcceptableValueOperator As Lookup.Operator
        Public Property AcceptableValue As String
        Public Property SortOrder As Integer
        Public Property IsActive As Boolean
        Public Property FoodCategoryID As Integer
    End Class
End Namespace
