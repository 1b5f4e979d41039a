Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Event Staff record, as the view models read it.
    ''' </summary>
    Public Class StaffEventStaff
        Inherits ModelBase

        Public Property WICStaff As WICStaff
        Public Property WICStaffID As Integer
    End Class
End Namespace
