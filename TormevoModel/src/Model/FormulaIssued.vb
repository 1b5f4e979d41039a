Namespace Tormevo.Model

    ''' <summary>
    ''' Formula issued record, as the view models read it.
    ''' </summary>
    Public Class FormulaIssued
        Inherits ModelBase

    End Class

End Namespace
