Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inappropriate Nutrition Practice lookup value, as the view models read it.
    ''' </summary>
    Public Class InappropriateNutritionPractice
        Inherits LookupBase
    End Class
End Namespace
