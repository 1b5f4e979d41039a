Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Peer Group Assignment Manual Override Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class PeerGroupAssignmentManualOverrideReason
        Inherits LookupBase
    End Class
End Namespace
