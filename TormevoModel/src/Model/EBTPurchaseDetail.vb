Namespace Tormevo.Model

    ''' <summary>
    ''' EBT purchase detail record, as the view models read it.
    ''' </summary>
    Public Class EBTPurchaseDetail
        Inherits ModelBase

    End Class

End Namespace
