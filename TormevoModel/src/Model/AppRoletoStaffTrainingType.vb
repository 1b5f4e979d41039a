Namespace Tormevo.Model

    ''' <summary>
    ''' App roleto staff training type record, as the view models read it.
    ''' </summary>
    Public Class AppRoletoStaffTrainingType
        Inherits ModelBase

    End Class

End Namespace
