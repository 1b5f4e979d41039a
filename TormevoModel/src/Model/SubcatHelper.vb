Namespace Tormevo.Model
    ''' <summary>
    ''' One food subcategory line under a CatHelper in a month-end benefit summary.
    ''' </summary>
    Public Class SubcatHelper
        Public Property FoodSubCategory As FoodSubcategory
        Public Property DisplayOfSubCatQuantity As String
    End Class
End Namespace
