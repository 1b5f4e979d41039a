Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Multiple Disqualifications Implementation lookup value, as the view models read it.
    ''' </summary>
    Public Class MultipleDisqualificationsImplementation
        Inherits LookupBase
    End Class
End Namespace
