Namespace Tormevo.Model

    ''' <summary>
    ''' EBT void transaction record, as the view models read it.
    ''' </summary>
    Public Class EBTVoidTransaction
        Inherits ModelBase

    End Class

End Namespace
