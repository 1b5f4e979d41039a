Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Staff Training Status lookup value, as the view models read it.
    ''' </summary>
    Public Class StaffTrainingStatus
        Inherits LookupBase
    End Class
End Namespace
