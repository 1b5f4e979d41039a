Namespace Tormevo.Model

    ''' <summary>
    ''' Food prescription detail record, as the view models read it.
    ''' </summary>
    Public Class FoodPrescriptionDetail
        Inherits ModelBase

        Public Property FoodSubcategory As FoodSubcategory
        Public Property FoodSubcategoryID As Integer
        Public Property IsHalfQuantitySelected As Boolean
        Public Property Quantity As Integer
        Public Property ctAlternateFundingSouceID As Integer?

        ''' <summary>The food prescription the detail belongs to.</summary>
        Public Property FoodPrescriptionID As Integer


        ''' <summary>
        ''' The amount added to a food subcategory's ID to name its or-option (the subcategory offered a
        ''' second time, bought under its or-option) in the prescription and issuance lists.
        ''' </summary>
        Public Const OrOptionFoodSubcategoryIDOffset As Integer = 1000000

        ''' <summary>The food subcategory's own ID: an or-option's ID less the offset, any other ID as it is.</summary>
        Public Shared Function ConvertFoodSubcategoryIDBack(FoodSubcategoryID As Integer) As Integer
            Return If(IsOrOptionUtilized(FoodSubcategoryID), FoodSubcategoryID - OrOptionFoodSubcategoryIDOffset, FoodSubcategoryID)
        End Function

        ''' <summary>Whether the ID names a subcategory's or-option (it carries the offset).</summary>
        Public Shared Function IsOrOptionUtilized(FoodSubcategoryID As Integer) As Boolean
            Return FoodSubcategoryID >= OrOptionFoodSubcategoryIDOffset
        End Function

        ''' <summary>A copy of the detail (the food subcategory is shared).</summary>
        Public Function CopyDetail() As FoodPrescriptionDetail
            Return DirectCast(MemberwiseClone(), FoodPrescriptionDetail)
        End Function

    End Class

End Namespace
