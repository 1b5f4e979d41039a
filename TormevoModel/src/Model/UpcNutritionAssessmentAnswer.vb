Namespace Tormevo.Model
    ''' <summary>
    ''' Upc Nutrition Assessment Answer record, as the view models read it.
    ''' </summary>
    Public Class UpcNutritionAssessmentAnswer
        Public Property UpcNutritionAssessmentQuestionID As Integer
        Public Property UPC As UPC
    End Class
End Namespace
