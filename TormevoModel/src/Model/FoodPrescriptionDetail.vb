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

    End Class

End Namespace
