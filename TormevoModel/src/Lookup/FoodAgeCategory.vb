Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Food age category lookup item.
    ''' </summary>
    Public Class FoodAgeCategory
        Inherits LookupBase

        ''' <summary>Shown on the screens; blank for the internal categories that the screens leave out.</summary>
        Public Property Description As String
        ''' <summary>The category's age range (months), lowest and highest.</summary>
        Public Property LowValue As Integer
        Public Property HighValue As Integer

        ''' <summary>Every food age category, internal ones included, as loaded with the configuration.</summary>
        Public Shared Function GetFoodAgeCategories() As IList(Of FoodAgeCategory)
            Return Configuration.Current.FoodAgeCategories
        End Function

    End Class

End Namespace
