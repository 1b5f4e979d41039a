Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Pending List Added Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class PendingListAddedReason
        Inherits LookupBase
    End Class
End Namespace
