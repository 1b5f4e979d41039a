Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Hearing Outcome lookup value, as the view models read it.
    ''' </summary>
    Public Class HearingOutcome
        Inherits LookupBase
    End Class
End Namespace
