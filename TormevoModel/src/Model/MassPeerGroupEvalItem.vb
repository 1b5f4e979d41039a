Namespace Tormevo.Model
    ''' <summary>
    ''' Mass Peer Group Eval Item record, as the view models read it.
    ''' </summary>
    Public Class MassPeerGroupEvalItem
    End Class
End Namespace
