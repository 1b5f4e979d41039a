Namespace Tormevo.Model

    ''' <summary>
    ''' Food record, as the view models read it.
    ''' </summary>
    Public Class Food
        Inherits ModelBase

        Public Property FoodCategoryID As Integer
        Public Property FoodClassificationID As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property InitialQuantity As Integer?
        Public Property MaximumQuantity As Integer
        Public Property MedicalDocumentationQuantity As Integer

    End Class

End Namespace
