Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class Template record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassTemplate
    End Class
End Namespace
