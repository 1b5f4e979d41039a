Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Migrant Status lookup value, as the view models read it.
    ''' </summary>
    Public Class MigrantStatus
        Inherits LookupBase
    End Class
End Namespace
