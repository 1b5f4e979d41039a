Namespace Tormevo.Model
    ''' <summary>
    ''' Grocery Supplier record, as the view models read it.
    ''' </summary>
    Public Class GrocerySupplier
        Inherits ModelBase

        Public Property Phone As Phone
        Public Property Address As Address
        Public Property Name As String
        Public Property IsAddressRequired As Boolean
        Public Property IsCorporate As Boolean
    End Class
End Namespace
