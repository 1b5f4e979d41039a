Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Language Spoken lookup value, as the view models read it.
    ''' </summary>
    Public Class LanguageSpoken
        Inherits LookupBase
    End Class
End Namespace
