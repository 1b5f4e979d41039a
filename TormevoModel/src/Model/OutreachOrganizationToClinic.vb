Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization To Clinic record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationToClinic
    End Class
End Namespace
