Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Nutrition Education Class Mode lookup value, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassMode
        Inherits LookupBase
    End Class
End Namespace
