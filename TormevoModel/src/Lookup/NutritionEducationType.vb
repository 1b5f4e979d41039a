Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Nutrition Education Type lookup value, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationType
        Inherits LookupBase
    End Class
End Namespace
