Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Event To Role record, as the view models read it.
    ''' </summary>
    Public Class StaffEventToRole
        Inherits ModelBase
    End Class
End Namespace
