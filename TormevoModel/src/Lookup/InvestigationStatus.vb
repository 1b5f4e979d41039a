Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Investigation Status lookup value, as the view models read it.
    ''' </summary>
    Public Class InvestigationStatus
        Inherits LookupBase
    End Class
End Namespace
