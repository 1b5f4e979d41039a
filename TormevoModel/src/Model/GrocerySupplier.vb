Namespace Tormevo.Model
    ''' <summary>
    ''' A grocery wholesaler vendors buy their WIC foods from.
    ''' </summary>
    Public Class GrocerySupplier
        Inherits ModelBase

        Public Property Phone As Phone
        Public Property Address As Address
        Public Property Name As String
        Public Property IsAddressRequired As Boolean
        Public Property IsCorporate As Boolean

        Public Shared Function GetAllGrocerySuppliers() As List(Of GrocerySupplier)
            Return DataServicesFactory.GetVendorDataservice().GetAllGrocerySuppliers()
        End Function

        Public Shared Function GetGrocerySupplierByID(ID As Integer) As GrocerySupplier
            Return DataServicesFactory.GetVendorDataservice().GetGrocerySupplierByID(ID)
        End Function

        ''' <summary>Saves the supplier (a new one when ID is 0) and returns it as saved.</summary>
        Public Shared Function InsertOrUpdateGrocerySupplier(Supplier As GrocerySupplier) As GrocerySupplier
            Return DataServicesFactory.GetVendorDataservice().InsertOrUpdateGrocerySupplier(Supplier)
        End Function
    End Class
End Namespace
