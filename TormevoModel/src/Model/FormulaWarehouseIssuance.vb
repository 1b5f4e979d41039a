Namespace Tormevo.Model

    ''' <summary>
    ''' Formula warehouse issuance record, as the view models read it.
    ''' </summary>
    Public Class FormulaWarehouseIssuance
        Inherits ModelBase

    End Class

End Namespace
