Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Dashboard type lookup item.
    ''' </summary>
    Public Class DashboardType
        Inherits LookupBase

    End Class

End Namespace
