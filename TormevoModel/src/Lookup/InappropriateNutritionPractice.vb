Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inappropriate Nutrition Practice lookup value, as the view models read it.
    ''' </summary>
    Public Class InappropriateNutritionPractice
        Inherits LookupBase
        Public Property WICCategory As WICCategory
    End Class
End Namespace
