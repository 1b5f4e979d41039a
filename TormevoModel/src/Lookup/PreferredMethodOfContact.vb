Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Preferred Method Of Contact lookup value, as the view models read it.
    ''' </summary>
    Public Class PreferredMethodOfContact
        Inherits LookupBase
    End Class
End Namespace
