Namespace Tormevo.Model

    ''' <summary>
    ''' EBT void detail record, as the view models read it.
    ''' </summary>
    Public Class EBTVoidDetail
        Inherits ModelBase

    End Class

End Namespace
