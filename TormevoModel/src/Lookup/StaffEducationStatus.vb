Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Staff Education Status lookup value, as the view models read it.
    ''' </summary>
    Public Class StaffEducationStatus
        Inherits LookupBase
    End Class
End Namespace
