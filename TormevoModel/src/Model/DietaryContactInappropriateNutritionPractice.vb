Namespace Tormevo.Model

    ''' <summary>
    ''' Dietary contact inappropriate nutrition practice record, as the view models read it.
    ''' </summary>
    Public Class DietaryContactInappropriateNutritionPractice
        Inherits ModelBase

        Public Property DietaryContactID As Integer
        Public Property InappropriateNutritionPractice As Lookup.InappropriateNutritionPractice
        Public Property InappropriateNutritionPracticesID As Integer

    End Class

End Namespace
