Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory authorization record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategoryAuthorization
        Inherits ModelBase

    End Class

End Namespace
