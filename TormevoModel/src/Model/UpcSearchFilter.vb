Namespace Tormevo.Model
    ''' <summary>
    ''' Upc Search Filter record, as the view models read it.
    ''' </summary>
    Public Class UpcSearchFilter
        Public Property Description As String
        Public Property UPCCode As String
        Public Property FoodCategoryID As Integer
        Public Property FoodSubCategoryID As Integer
        Public Property ManufacturerID As Integer
        Public Property PricingTierID As Integer
        Public Property StartRow As Integer
        Public Property TakeRecordCount As Integer
        Public Property SortFields As List(Of SortDescription)
    End Class
End Namespace
