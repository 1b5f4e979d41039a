Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Nutrition Education Status lookup value, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationStatus
        Inherits LookupBase
    End Class
End Namespace
