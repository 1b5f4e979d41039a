Namespace Tormevo.Model

    ''' <summary>
    ''' The early end of a certification: when, why and by whom.
    ''' </summary>
    Public Class CertificationTermination
        Inherits ModelBase

        Public Property CertificationID As Integer
        Public Property TerminationDate As Date
        Public Property TerminatedByAppUserID As Integer
        Public Property TerminationReasonID As Integer
        Public Property TerminationReason As Lookup.CertificationTerminationReason
        ''' <summary>Set when the certification was reinstated after the termination.</summary>
        Public Property ReinstationDate As Date?

        ''' <summary>Saves the termination; returns its ID.</summary>
        Public Function AddOrUpdateCertificationTermination() As Integer
            Return DataServicesFactory.GetCertificationDataService().SaveCertificationTermination(Me)
        End Function

        ''' <summary>
        ''' Tells the EBT host of the termination: the terminated individual's family account is
        ''' updated (see EBTUpdateCertificationResponse.UpdateFamilyEBA). ServerID is the server the
        ''' update is sent from (1 online).
        ''' </summary>
        Public Function AddOrUpdateEBTEBA(ServerID As Integer) As EBTUpdateCertificationResponse
            Dim certification = DataServicesFactory.GetCertificationDataService().GetCertification(CertificationID)
            Dim individualID = If(certification.Individual IsNot Nothing, certification.Individual.ID, certification.IndividualID)
            Dim individual = Family.GetIndividual(individualID)
            Return EBTUpdateCertificationResponse.UpdateFamilyEBA(Family.GetFamily(individual.FamilyID), individual)
        End Function

        ''' <summary>Tells the EBT host that the individual of the family no longer takes part (an application that expired); see AddOrUpdateEBTEBA.</summary>
        Public Shared Function InactivateEBA(Family As Family, Individual As Individual, ServerID As Integer) As EBTUpdateCertificationResponse
            Return EBTUpdateCertificationResponse.UpdateFamilyEBA(Family, Individual)
        End Function

    End Class

End Namespace
