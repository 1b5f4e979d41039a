Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Event WICStaff Search Result record, as the view models read it.
    ''' </summary>
    Public Class StaffEventWICStaffSearchResult
        Public Property WICStaff As WICStaff
    End Class
End Namespace
