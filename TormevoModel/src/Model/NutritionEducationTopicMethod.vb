Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Topic Method record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationTopicMethod
        Inherits ModelBase

        Public Property Method As Lookup.Method
        Public Property NutritionEducationTopic As NutritionEducationTopic
        Public Property WicCategory As Lookup.WICCategory
        Public Property MethodID As Integer
    End Class
End Namespace
