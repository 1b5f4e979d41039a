Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Topic Category record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationTopicCategory
        Inherits ModelBase

        Public Property WicCategory As Lookup.WICCategory
        Public Property NutritionEducationTopic As NutritionEducationTopic
        Public Property Method As Lookup.Method
        Public Property ctWICCategoryID As Integer
    End Class
End Namespace
