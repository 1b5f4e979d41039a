Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Hearing Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class HearingReason
        Inherits LookupBase
    End Class
End Namespace
