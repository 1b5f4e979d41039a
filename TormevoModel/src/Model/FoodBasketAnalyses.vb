Namespace Tormevo.Model

    ''' <summary>
    ''' Food basket analyses record, as the view models read it.
    ''' </summary>
    Public Class FoodBasketAnalyses
        Inherits ModelBase

    End Class

End Namespace
