Namespace Tormevo.Model

    ''' <summary>
    ''' Dietary contact inappropriate nutrition practice record, as the view models read it.
    ''' </summary>
    Public Class DietaryContactInappropriateNutritionPractice
        Inherits ModelBase

    End Class

End Namespace
