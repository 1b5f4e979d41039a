Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization To Clinic record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationToClinic
        Inherits ModelBase

        Public Property LocalAgencyID As Integer

        Public Property StateAgencyID As Integer

        Public Property ClinicID As Integer

        Public Shared Function GetOutreachOrganizationToClinics(ID As Integer, Arg1 As Integer?, Arg2 As Integer?) As List(Of OutreachOrganizationToClinic)
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationToClinics(ID, Arg1, Arg2)
        End Function
        ''' <summary>The outreach organization linked to the agency or clinic.</summary>
        Public Property OutreachOrganizationID As Integer

    End Class
End Namespace
