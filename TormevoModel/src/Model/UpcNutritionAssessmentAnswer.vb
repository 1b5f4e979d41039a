Namespace Tormevo.Model
    ''' <summary>
    ''' Upc Nutrition Assessment Answer record, as the view models read it.
    ''' </summary>
    Public Class UpcNutritionAssessmentAnswer
        Inherits ModelBase

        ''' <summary>Largest answer a question takes (a guess: the answer column holds up to 99999.99).</summary>
        Public Const AnswerValueMaxValue As Decimal = 99999.99D

        Public Property UpcNutritionAssessmentQuestionID As Integer
        Public Property UPC As UPC
        Public Property AnswerValue As Decimal?
    End Class
End Namespace
