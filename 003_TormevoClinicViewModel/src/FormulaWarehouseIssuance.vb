''' <summary>
''' Issuance of formula from the formula warehouse, as part of the formula wizard.
''' </summary>
Public Class FormulaWarehouseIssuance
    Inherits ViewModelBase
End Class
