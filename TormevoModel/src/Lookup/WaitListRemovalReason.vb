Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Wait List Removal Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class WaitListRemovalReason
        Inherits LookupBase
    End Class
End Namespace
