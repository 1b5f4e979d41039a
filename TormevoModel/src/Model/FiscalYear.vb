Namespace Tormevo.Model

    ''' <summary>
    ''' Fiscal year record, as the view models read it.
    ''' </summary>
    Public Class FiscalYear
        Inherits ModelBase

    End Class

End Namespace
