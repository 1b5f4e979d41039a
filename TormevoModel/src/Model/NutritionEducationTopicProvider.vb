Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Topic Provider record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationTopicProvider
        Inherits ModelBase

        Public Property Provider As NutritionalEducationProvider
        Public Property ExternalCode As String
        Public Property NutritionEducationTopic As NutritionEducationTopic
        Public Property IsIntegrated As Boolean
        Public Property NutritionalEducationProviderID As Integer
    End Class
End Namespace
