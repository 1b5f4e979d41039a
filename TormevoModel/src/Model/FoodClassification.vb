Namespace Tormevo.Model

    ''' <summary>
    ''' Food classification record, as the view models read it.
    ''' </summary>
    Public Class FoodClassification
        Inherits ModelBase

    End Class

End Namespace
