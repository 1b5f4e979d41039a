<Collection("DataServices")>
Public Class FamilyOperationsTests

    Private ReadOnly m_Client As FamilyOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FamilyOperationsClient)()
    End Sub

    <Fact>
    Public Sub ParticipantCommentsAreTheIndividualsAndTheFamilysOfThatType()
        Assert.Equal({"Own health note", "Family health note"}, m_Client.HealthComments(7301, 7302))
    End Sub

    ''' <summary>The transfer screen opens on a read family only with its clinic, the clinic's local agency and that one's state agency.</summary>
    <Fact>
    Public Sub ReadFamilyHasItsClinicAndAgencies()
        Assert.Equal("Denver East Clinic|Denver Local Agency|Colorado State WIC Agency", m_Client.ClinicChain(ClinicID:=2001))
    End Sub

    ''' <summary>A read family has the system configuration's issuance frequency (ID 1, a month) until the frequency popup saves its own.</summary>
    <Fact>
    Public Sub ReadFamilyHasItsIssuanceFrequency()
        Assert.Equal("1|3", m_Client.IssuanceFrequencyMonths(FrequencyID:=3))
    End Sub

End Class

''' <summary>The participant comment and family read calls of the tests, made in the client's domain.</summary>
Public Class FamilyOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Saves health comments about the individual and about the family, and an income comment; answers the health
    ''' comments ParticipantComments shows for the individual.
    ''' </summary>
    Public Function HealthComments(FamilyID As Integer, IndividualID As Integer) As String()
        Dim common = DataServicesFactory.GetCommonDataservice()
        Dim save = Sub(individual As Integer?, type As ParticipantCommentType, text As String)
                       Dim threadID As Integer = common.SaveCommentThread(New CommentThread With {.FamilyID = FamilyID, .IndividualID = individual, .ParticipantCommentType = type})
                       common.SaveComments(New List(Of Comment) From {New Comment With {.CommentThreadID = threadID, .PlainText = text}})
                   End Sub
        save(IndividualID, ParticipantCommentType.Health, "Own health note")
        save(Nothing, ParticipantCommentType.Health, "Family health note")
        save(IndividualID, ParticipantCommentType.Income, "Income note")
        Dim comments = Family.GetParticipantComments(FamilyID, IndividualID, False, True, ParticipantCommentType.Health)
        Return comments(ParticipantCommentType.Health).SelectMany(Function(t) t.Comments).Select(Function(c) c.PlainText).ToArray()
    End Function

    ''' <summary>Saves a family of the clinic and reads it back as the transfer screen reads it: its clinic's, agency's and state agency's names.</summary>
    Public Function ClinicChain(ClinicID As Integer) As String
        Dim created As New Family With {.ClinicID = ClinicID}
        Assert.True(created.SaveFamilyAndIndividuals(New List(Of Individual)))
        Dim clinic = Family.GetFamily(created.ID).Clinic
        Return clinic.DisplayName & "|" & clinic.LocalAgency.DisplayName & "|" & clinic.LocalAgency.StateAgency.StateAgencyName
    End Function

    ''' <summary>
    ''' The months of a new family's issuance frequency as GetFamily reads it, then, once the frequency popup saved the one of
    ''' FrequencyID (ConfigureIssuanceFrequency.SaveFamily), as its member's family reads it.
    ''' </summary>
    Public Function IssuanceFrequencyMonths(FrequencyID As Integer) As String
        Dim member As New Woman With {.FirstName = "Ann", .LastName = "Frequency", .IsWoman = True}
        Dim created As New Family With {.ClinicID = 1}
        Assert.True(created.SaveFamilyAndIndividuals(New List(Of Individual) From {member}))
        Dim family = Tormevo.Model.Family.GetFamily(created.ID)
        Dim before = family.IssuanceFrequency.NumberOfMonths
        family.IssuanceFrequencyID = FrequencyID
        family.UpdateIssuanceFrequency()
        Return before & "|" & Tormevo.Model.Family.GetIndividual(member.ID).Family.IssuanceFrequency.NumberOfMonths
    End Function

End Class
