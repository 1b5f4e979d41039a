Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Journal Activity lookup value, as the view models read it.
    ''' </summary>
    Public Class JournalActivity
        Inherits LookupBase
    End Class
End Namespace
