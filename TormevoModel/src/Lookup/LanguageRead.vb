Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Language Read lookup value, as the view models read it.
    ''' </summary>
    Public Class LanguageRead
        Inherits LookupBase
    End Class
End Namespace
