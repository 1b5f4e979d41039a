Namespace Tormevo.Model
    ''' <summary>
    ''' Item record, as the view models read it.
    ''' </summary>
    Public Class Item
        Inherits ModelBase

        Public Property ProductType As ProductType
        Public Property Product As Product
        Public Property Name As String
        Public Property ProductID As Integer
        Public Property WICSerialNumber As String
        Public Property ManufacturerSerialNumber As String
        Public Property ManufacturerBatchInformation As String
        Public Property ManufacturerExpirationDate As Date
        Public Property ItemID As Integer
        Public Property FICreationStatusID As Integer
        Public Property PrintDate As Date
        Public Property SignatureID As Integer
        Public Property SignatureParentGuardianCareTakerID As Integer
        Public Property SignatureProxyID As Integer
        Public Property SerialNumber As String

        Public Shared Function GetItem(ID As Integer) As Item
            Return DataServicesFactory.GetInventoryDataservice().GetItem(ID)
        End Function

        ''' <summary>The stock items of the product.</summary>
        Public Shared Function GetItems(ProductID As Integer) As List(Of Item)
            Return DataServicesFactory.GetInventoryDataservice().GetItemsByProductID(ProductID)
        End Function

        ''' <summary>The product's item bearing that serial number (the WIC or the manufacturer's); Nothing when none does.</summary>
        Public Shared Function GetItembySerialNumber(SerialNumber As String, ProductID As Integer) As Item
            Return GetItems(ProductID).FirstOrDefault(Function(i) i.HasSerialNumber(SerialNumber))
        End Function

        ''' <summary>The item bearing that serial number among the products of that type; Nothing when none does.</summary>
        Public Shared Function GetItemByProductType(SerialNumber As String, ProductTypeID As Integer) As Item
            Return Product.GetProducts(ProductTypeID).SelectMany(Function(p) GetItems(p.ID)).FirstOrDefault(Function(i) i.HasSerialNumber(SerialNumber))
        End Function

        Private Function HasSerialNumber(Number As String) As Boolean
            Return Not String.IsNullOrEmpty(Number) AndAlso (Number = SerialNumber OrElse Number = WICSerialNumber OrElse Number = ManufacturerSerialNumber)
        End Function

        ''' <summary>The warehouse the item is kept at.</summary>
        Public Property WarehouseID As Integer

        ''' <summary>The item's current inventory status.</summary>
        Public Property InventoryStatusID As Integer

        ''' <summary>When the item took its current inventory status.</summary>
        Public Property InventoryStatusDate As Date
    End Class
End Namespace
