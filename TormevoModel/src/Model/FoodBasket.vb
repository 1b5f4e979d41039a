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
        Public Property FoodBasketDetails As New List(Of FoodBasketDetail)

        Public Shared Function GetAllFoodBaskets() As List(Of FoodBasket)
            Return DataServicesFactory.GetVendorDataservice().GetAllFoodBaskets()
        End Function

        ''' <summary>Whether the basket is in use elsewhere (then it may not be deleted).</summary>
        Public Shared Function GetIsFoodBasketUsed(FoodBasketID As Integer) As Boolean
            Return DataServicesFactory.GetVendorDataservice().GetIsFoodBasketUsed(FoodBasketID)
        End Function

        Public Shared Sub DeleteFoodBasket(FoodBasketID As Integer)
            DataServicesFactory.GetVendorDataservice().DeleteFoodBasket(FoodBasketID)
        End Sub

        ''' <summary>Stores the basket with its details; returns it as saved.</summary>
        Public Function Save() As FoodBasket
            Return DataServicesFactory.GetVendorDataservice().SaveFoodBasket(Me)
        End Function

    End Class

End Namespace
