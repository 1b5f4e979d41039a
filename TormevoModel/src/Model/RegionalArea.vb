Namespace Tormevo.Model
    ''' <summary>
    ''' Regional Area record, as the view models read it.
    ''' </summary>
    Public Class RegionalArea
        Inherits ModelBase

        Public Property DisplayName As String

        Public Shared Function GetRegionalArea(ID As Integer) As RegionalArea
            Return DataServicesFactory.GetCommonDataservice().GetRegionalArea(ID)
        End Function

        ''' <summary>The clinic's regional area association in effect on that day (started by then, not ended before it); Nothing when there is none.</summary>
        Public Shared Function GetEffectiveRegionalAreaForClinic(ClinicID As Integer, AsOf As Date) As RegionalAreaClinic
            Return DataServicesFactory.GetCommonDataservice().GetRegionalAreaClinics(ClinicID).
                Where(Function(a) a.EffectiveStartDate <= AsOf AndAlso (Not a.EffectiveEndDate.HasValue OrElse a.EffectiveEndDate.Value >= AsOf)).
                OrderByDescending(Function(a) a.EffectiveStartDate).FirstOrDefault()
        End Function

        ''' <summary>The regional areas of the state agency's clinics in effect on that day, each with the IDs of its clinics.</summary>
        Public Shared Function GetRegionalAreaAssociations(StateAgencyID As Integer, AsOf As Date) As List(Of RegionalAreaTransport)
            Return DataServicesFactory.GetCommonDataservice().GetRegionalAreaAssociations(StateAgencyID, AsOf)
        End Function
    End Class
End Namespace
