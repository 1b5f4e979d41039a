Namespace Tormevo.Model

    ''' <summary>
    ''' Formula supplier record, as the view models read it.
    ''' </summary>
    Public Class FormulaSupplier
        Inherits ModelBase

    End Class

End Namespace
