Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategory
        Inherits ModelBase

    End Class

End Namespace
