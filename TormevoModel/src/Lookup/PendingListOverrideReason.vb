Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Pending List Override Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class PendingListOverrideReason
        Inherits LookupBase
    End Class
End Namespace
