Namespace Tormevo.Model

    ''' <summary>
    ''' Dual participation detail record, as the view models read it.
    ''' </summary>
    Public Class DualParticipationDetail
        Inherits ModelBase

        Public Property AuthorizedRepresentativeCityStateZip As String
        Public Property AuthorizedRepresentativeName As String
        Public Property AuthorizedRepresentativeStreetAddress As String
        Public Property BirthWeightCalculated As Object
        Public Property CertificationEndDate As Date?
        Public Property CertificationStartDate As Date?
        Public Property ClinicAlternateID As Integer
        Public Property ClinicName As String
        Public Property DateofBirth As String
        Public Property FamilyWicID As Integer
        Public Property FoodInstrumentIssuedDate As Date?
        Public Property FoodInstrumentPaidDate As Date?
        Public Property FoodInstrumentSerialNumber As Object
        Public Property Gender As String
        Public Property IndividualID As Integer
        Public Property IsOtherState As Boolean
        Public Property LocalAgencyID As Integer
        Public Property LocalAgencyName As String
        Public Property ParentGuardianName As String
        Public Property ParticipantID As String
        Public Property ParticipantName As String
        ''' <summary>The month the dual participation was found in, as shown.</summary>
        Public Property ParticipationMonth As String
        Public Property Source As String
        ''' <summary>The participant's WIC category code, as the screens keep a category's CategoryCode: its one letter (P, B, N, I, C).</summary>
        Public Property WICCategory As String

        ''' <summary>
        ''' The pairs of participant records that may be one person taking part twice: the same name and
        ''' date of birth on two individuals, at least one of them in that local agency (any agency for
        ''' 0), leaving out pairs already disassociated.
        ''' </summary>
        Public Shared Function SearchDualParticipations(LocalAgencyID As Integer) As List(Of DualParticipationMatch)
            Return If(DataServicesFactory.GetFamilyDataservice().SearchDualParticipations(LocalAgencyID), New List(Of DualParticipationMatch))
        End Function

    End Class

    ''' <summary>
    ''' Two participant records found alike; IsDualParticipation when their certification periods
    ''' overlap (both take part at the same time).
    ''' </summary>
    Public Class DualParticipationMatch
        Public Property Participant1 As DualParticipationDetail
        Public Property Participant2 As DualParticipationDetail
        Public Property IsDualParticipation As Boolean
    End Class

End Namespace
