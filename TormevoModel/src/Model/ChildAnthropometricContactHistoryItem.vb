Namespace Tormevo.Model

    ''' <summary>
    ''' Child anthropometric contact history item record, as the view models read it.
    ''' </summary>
    Public Class ChildAnthropometricContactHistoryItem
        Inherits ModelBase

    End Class

End Namespace
