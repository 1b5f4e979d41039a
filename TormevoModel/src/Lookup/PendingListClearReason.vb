Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Pending List Clear Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class PendingListClearReason
        Inherits LookupBase
    End Class
End Namespace
