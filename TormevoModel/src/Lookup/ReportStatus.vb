Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Report Status lookup value, as the view models read it.
    ''' </summary>
    Public Class ReportStatus
        Inherits LookupBase
    End Class
End Namespace
