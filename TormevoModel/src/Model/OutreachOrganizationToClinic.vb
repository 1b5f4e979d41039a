Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization To Clinic record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationToClinic
        Public Property LocalAgencyID As Integer

        Public Property StateAgencyID As Integer

        Public Property ClinicID As Integer

        Public Shared Function GetOutreachOrganizationToClinics(ID As Integer, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of OutreachOrganizationToClinic)
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationToClinics(ID, LocalAgencyID, ClinicID)
        End Function
    End Class
End Namespace
