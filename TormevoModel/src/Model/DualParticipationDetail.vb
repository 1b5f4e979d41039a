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
        Public Property ParticipantID As Integer
        Public Property ParticipantName As String
        Public Property ParticipationMonth As ParticipationMonth
        Public Property Source As String
        Public Property WICCategory As Lookup.WICCategory

    End Class

End Namespace
