Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Staff Event Status lookup value, as the view models read it.
    ''' </summary>
    Public Class StaffEventStatus
        Inherits LookupBase
    End Class
End Namespace
