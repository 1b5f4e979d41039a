Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Hearing Type lookup value, as the view models read it.
    ''' </summary>
    Public Class HearingType
        Inherits LookupBase
    End Class
End Namespace
