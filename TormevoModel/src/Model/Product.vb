Namespace Tormevo.Model
    ''' <summary>
    ''' Product record, as the view models read it.
    ''' </summary>
    Public Class Product
        Inherits ModelBase

        Public Property ProductType As ProductType
        Public Property Item As Item
        Public Property Notes As String
        Public Property MCHItemID As String
        Public Property Active As Boolean
        Public Property ReorderPoint As Integer
        Public Property LeadTime As Integer
        Public Property ProductTypeID As Integer
        Public Property Name As String
        Public Property ManufacturerID As Integer
        Public Property Manufacturer As Manufacturer
        Public Property CAPWarehouseID As String

        Public Shared Function SearchProducts(ProductID As Integer?, Name As String, ProductTypeIDs As List(Of Integer)) As List(Of Product)
            Return DataServicesFactory.GetFoodDataService().SearchProducts(ProductID, Name, ProductTypeIDs)
        End Function

        Public Shared Function GetProducts(ProductTypeID As Integer) As List(Of Product)
            Return DataServicesFactory.GetFoodDataService().GetProducts(ProductTypeID)
        End Function

        Public Shared Function GetProduct(ProductID As Integer) As Product
            Return DataServicesFactory.GetFoodDataService().GetProduct(ProductID)
        End Function

        Public Property ManufacturerModel As String

        ''' <summary>Adds the product, or updates it when it has an ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataService().SaveProduct(Me)
        End Sub
        ''' <summary>The food subcategory the product is the inventory item of (formula, breast pumps).</summary>
        Public Property FoodSubcategoryID As Integer?

    End Class
End Namespace
