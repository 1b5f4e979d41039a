''' <summary>
''' Holds a formula supplier's ID, display name, active flag and underlying model record for
''' binding.
''' </summary>
Public Class FormulaSupplierVM
    Public Property ID() As Integer
    Public Property DisplayName() As String
    Public Property FormulaSupplierModel() As Tormevo.Model.FormulaSupplier
    Public Property IsActive() As Boolean?

End Class
