Namespace Tormevo.Model
    ''' <summary>
    ''' Product record, as the view models read it.
    ''' </summary>
    Public Class Product
        Inherits ModelBase

        Public Property ProductType As ProductType
        Public Property Item As Item
        Public Property Notes As String
        Public Property MCHItemID As Integer
        Public Property Active As Boolean
        Public Property ReorderPoint As Integer
        Public Property LeadTime As DateTime
        Public Property ProductTypeID As Integer
        Public Property Name As String
        Public Property ManufacturerID As Integer
        Public Property Manufacturer As Manufacturer
        Public Property CAPWarehouseID As Integer

        Public Shared Function SearchProducts(Arg0 As Integer?, Name As String, Producttypeidlist As Integer?) As List(Of Product)
            Return DataServicesFactory.GetFoodDataService().SearchProducts(Arg0, Name, Producttypeidlist)
        End Function

        Public Shared Function GetProducts(EBT As Object) As List(Of Product)
            Return DataServicesFactory.GetFoodDataService().GetProducts(EBT)
        End Function

        Public Shared Function GetProduct(ProductID As Integer) As Product
            Return DataServicesFactory.GetFoodDataService().GetProduct(ProductID)
        End Function

        Public Property ManufacturerModel As Object
    End Class
End Namespace
