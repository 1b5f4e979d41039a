Namespace Tormevo.Model

    ''' <summary>
    ''' Chartof accounts category record, as the view models read it.
    ''' </summary>
    Public Class ChartofAccountsCategory
        Inherits ModelBase

    End Class

End Namespace
