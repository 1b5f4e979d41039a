Namespace Tormevo.Model

    ''' <summary>
    ''' Food basket record, as the view models read it.
    ''' </summary>
    Public Class FoodBasket
        Inherits ModelBase

        Public Property EndDate As Date?
        Public Property IsActive As Boolean
        Public Property Name As Object
        Public Property StartDate As Date

    End Class

End Namespace
