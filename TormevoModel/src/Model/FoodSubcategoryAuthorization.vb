Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory authorization record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategoryAuthorization
        Inherits ModelBase

        Public Property EndDate As Date?
        Public Property FoodSubcategoryID As Integer
        Public Property ReconstitutedFluidOunces As Object
        Public Property StartDate As Date

    End Class

End Namespace
