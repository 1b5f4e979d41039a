Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization To Clinic record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationToClinic
        Public Property LocalAgencyID As Integer

        Public Property StateAgencyID As Integer

        Public Property ClinicID As Integer

        Public Shared Function GetOutreachOrganizationToClinics(ID As Integer, Arg1 As Integer?, Arg2 As Integer?) As List(Of OutreachOrganizationToClinic)
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationToClinics(ID, Arg1, Arg2)
        End Function
    End Class
End Namespace
