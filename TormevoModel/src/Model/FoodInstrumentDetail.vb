Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument detail record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentDetail
        Inherits ModelBase

        Public Property AlternateFundingSourceID As Integer
        Public Property FoodInstrumentID As Integer
        Public Property FoodSubCategoryDescription As String
        Public Property FoodSubcategory As FoodSubcategory
        Public Property FoodSubcategoryID As Integer
        Public Property IsOrOptionSelected As Boolean
        Public Property Quantity As Integer
        Public Property QuantityString As String

    End Class

End Namespace
