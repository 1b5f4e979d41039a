Namespace Tormevo.Model

    ''' <summary>
    ''' Food category record, as the view models read it.
    ''' </summary>
    Public Class FoodCategory
        Inherits ModelBase

    End Class

End Namespace
