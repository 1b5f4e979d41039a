Namespace Tormevo.Model
    ''' <summary>
    ''' A manual food instrument waiting to be matched or saved; the pending-manual-FI update
    ''' events carry it.
    ''' </summary>
    Public Class PendingManualFI
        Inherits ModelBase
    End Class
End Namespace
