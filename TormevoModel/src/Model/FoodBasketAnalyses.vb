Namespace Tormevo.Model

    ''' <summary>
    ''' Food basket analyses record, as the view models read it.
    ''' </summary>
    Public Class FoodBasketAnalyses
        Inherits ModelBase

        ''' <summary>The vendor whose food basket was analysed.</summary>
        Public Property VendorID As Integer

    End Class

End Namespace
