Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Food age category lookup item.
    ''' </summary>
    Public Class FoodAgeCategory
        Inherits LookupBase

    End Class

End Namespace
