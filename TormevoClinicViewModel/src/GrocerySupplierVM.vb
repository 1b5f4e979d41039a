''' <summary>
''' Holds a grocery supplier's ID, display name and underlying model record for binding.
''' </summary>
Public Class GrocerySupplierVM
    Public Property ID() As Integer
    Public Property DisplayName() As String

    Public Property GrocerySupplierModel() As Tormevo.Model.GrocerySupplier
End Class
