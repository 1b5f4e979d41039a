Namespace Tormevo.Model
    ''' <summary>
    ''' Link of an inventory product to the food subcategory it counts under.
    ''' </summary>
    Public Class FoodSubcategoryProduct
        Inherits ModelBase

        ''' <summary>The subcategory the product counts under.</summary>
        Public Property FoodSubcategoryID As Integer
        ''' <summary>The linked product.</summary>
        Public Property ProductID As Integer
        ''' <summary>The subcategory, with its food category, as read.</summary>
        Public Property FoodSubcategory As FoodSubcategory

        ''' <summary>The product's subcategory link; Nothing when the product has none.</summary>
        Public Shared Function GetFoodSubcategoryToProductbyProductId(ProductID As Integer) As FoodSubcategoryProduct
            Return DataServicesFactory.GetInventoryDataservice().GetFoodSubcategoryProductByProductID(ProductID)
        End Function

        ''' <summary>Adds the link, or updates it when it has an ID; returns its ID.</summary>
        Public Function Save() As Integer
            ID = DataServicesFactory.GetInventoryDataservice().SaveFoodSubcategoryProduct(Me)
            Return ID
        End Function
    End Class
End Namespace
