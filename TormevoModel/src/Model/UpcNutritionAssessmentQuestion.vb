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
        Public Property ctOperatorID As Integer
        ''' <summary>Set by the screen on a question it changed, so that only changed questions are saved.</summary>
        Public Property IsUpdated As Boolean
        ''' <summary>Set by the screen on a question it made, so that it is saved.</summary>
        Public Property IsAdded As Boolean

        ''' <summary>Stores the question; a new one takes the ID the store gives it.</summary>
        Public Function AddOrUpdateNutrtitionAssesmentQuestion() As Boolean
            ID = DataServicesFactory.GetFoodDataService().AddOrUpdateUpcNutritionAssessmentQuestion(Me)
            Return ID > 0
        End Function
    End Class
End Namespace
