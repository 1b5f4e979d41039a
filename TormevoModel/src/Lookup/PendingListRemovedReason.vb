Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Pending List Removed Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class PendingListRemovedReason
        Inherits LookupBase
    End Class
End Namespace
