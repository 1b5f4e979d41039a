Namespace Tormevo.Model

    ''' <summary>
    ''' App roleto staff training type record, as the view models read it.
    ''' </summary>
    Public Class AppRoletoStaffTrainingType
        Inherits ModelBase

        Public Property AppRoleID As Integer
        Public Property StaffTrainingTypeID As Integer

    End Class

End Namespace
