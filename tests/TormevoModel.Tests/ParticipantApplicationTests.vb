<Collection("DataServices")>
Public Class ParticipantApplicationTests

    Private ReadOnly m_Client As ParticipantApplicationClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of ParticipantApplicationClient)()
    End Sub

    <Fact>
    Public Sub CertifiedWomansSubsequentCertificationLoadsHerApplication()
        Assert.Equal("Certified 2 True | 2 True True", m_Client.CertifiedWomansApplication())
    End Sub

    <Fact>
    Public Sub InfantAndChildAddedAtIntakeReadBackWithTheirTypes()
        Assert.Equal({"Child " & CInt(WicCategory.Infant), "Child " & CInt(WicCategory.Child), "Woman " & CInt(WicCategory.Pregnant)}, m_Client.IntakeMembersReadBack())
    End Sub

    <Fact>
    Public Sub DietaryContactSavedOnceIsStoredOnce()
        Assert.Equal("1 True True", m_Client.DietaryContactSavedOnce())
    End Sub

    <Fact>
    Public Sub CertifiedChildIsOfferedForSubsequentCertification()
        Assert.Equal({"True 2", "False 2"}, m_Client.ChildrenOfferedForSubsequentCertification())
    End Sub

    <Fact>
    Public Sub IncomeOverviewOpensAndReApplyStartsAnOpenApplication()
        Assert.Equal("Annual|1 Open", m_Client.IncomeOverviewAndReApply())
    End Sub

    <Fact>
    Public Sub ImmunizationContactSavedAsReferReopensWithItsStatus()
        Assert.Equal("True Refer", m_Client.ImmunizationContactSaved())
    End Sub

End Class

''' <summary>The participants' application calls of the tests (as the family, intake and contact pages make them), made in the client's domain.</summary>
Public Class ParticipantApplicationClient
    Inherits MarshalByRefObject

    ''' <summary>A family saved with those members, each with an application of that status and a certification running today; the family as the search caches it.</summary>
    Private Shared Function CertifiedFamily(ParamArray Members As Individual()) As Family
        Dim family As New Family With {.WicId = 9261}
        family.SaveFamilyAndIndividuals(Members.ToList())
        For Each member In Members
            member.StartNewApplication(New Application With {.ApplicationStatusID = 2, .ApplicationDate = Date.Today}, family)
            DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = member.ID, .StartDate = Date.Today.AddMonths(-1), .EndDate = Date.Today.AddMonths(5)})
        Next
        Return Cache.Retrieve(Of Family)(family.ID)
    End Function

    ''' <summary>
    ''' A certified woman's family read from the cache (FamilySubsequentCertification): her header status, her application's
    ''' status and whether it holds her (and her family her); then, after a new application is started, the status and the links again.
    ''' </summary>
    Public Function CertifiedWomansApplication() As String
        Dim woman = CertifiedFamily(New Woman With {.FirstName = "Ann", .IsWoman = True, .WicCategory = WicCategory.Pregnant}).LivingIndividuals.Single()
        Dim header = woman.GetIndividualHeaderDetails()
        Dim before = String.Join(" ", header.Status, woman.Application.ApplicationStatusID, woman.Application.Individual Is woman AndAlso woman.Family.LivingIndividuals.Contains(woman))
        Dim started = woman.StartNewApplication(New Application With {.ApplicationStatusID = 2, .ApplicationDate = Date.Today}, Family.GetFamily(woman.FamilyID))
        Dim reread = Family.GetFamily(woman.FamilyID).LivingIndividuals.Single()
        Return before & " | " & String.Join(" ", reread.Application.ApplicationStatusID, reread.Application.ID = started.ID, woman.Application.Individual Is woman)
    End Function

    ''' <summary>An infant, a child and a woman as intake builds them, saved with their family and read back: each one's type and WIC category.</summary>
    Public Function IntakeMembersReadBack() As String()
        Dim family As New Family With {.WicId = 9262}
        family.SaveFamilyAndIndividuals(New List(Of Individual) From {
            New Child With {.FirstName = "Bea", .IsChild = True, .WicCategory = WicCategory.Infant},
            New Child With {.FirstName = "Cal", .IsChild = True, .WicCategory = WicCategory.Child},
            New Woman With {.FirstName = "Dee", .IsWoman = True, .WicCategory = WicCategory.Pregnant}})
        Return Cache.Retrieve(Of Family)(family.ID).AllIndividuals.Select(Function(i) i.GetType().Name & " " & CInt(i.GetWICCategory())).ToArray()
    End Function

    ''' <summary>
    ''' The dietary contact page's save for the current woman's application: the contact holds her, she holds the
    ''' application. Answers her contacts stored, whether the contact took its ID and whether the application holds it.
    ''' </summary>
    Public Function DietaryContactSavedOnce() As String
        Dim application = CertifiedFamily(New Woman With {.FirstName = "Eve", .IsWoman = True}).LivingIndividuals.Single().Application
        Dim contact As New DietaryContact With {.Individual = application.Individual, .ContactDate = Date.Today}
        contact.AddorUpdateDietaryContactWithAssessmentAnswers()
        contact.Individual.Application.AddOrUpdateDietaryContact(contact)
        Return String.Join(" ", application.Individual.GetDietaryContactHistry().Count, contact.ID > 0, application.DietaryContactID = contact.ID)
    End Function

    ''' <summary>A certified child of three and one of six in a family: whether each is categorically eligible, and its application's status.</summary>
    Public Function ChildrenOfferedForSubsequentCertification() As String()
        Return CertifiedFamily(New Child With {.FirstName = "Fay", .IsChild = True, .WicCategory = WicCategory.Child, .DateOfBirth = Date.Today.AddYears(-3)},
                               New Child With {.FirstName = "Gus", .IsChild = True, .WicCategory = WicCategory.Child, .DateOfBirth = Date.Today.AddYears(-6)}).
            LivingIndividuals.Select(Function(i) String.Join(" ", DirectCast(i, Child).IsCategorilyEligible, i.Application.ApplicationStatusID)).ToArray()
    End Function

    ''' <summary>
    ''' Income Overview's comparison period (IncomeCalculator: the configuration's frequency 1), then Subsequent Certification's
    ''' Re-apply for a certified woman (ReApplicationConfirmation.StartNewApplication: the configuration's single Open status):
    ''' "period|status of her application read back".
    ''' </summary>
    Public Function IncomeOverviewAndReApply() As String
        Dim period = Configuration.Current.TotalIncomeFrequencies.Single(Function(f) f.ID = 1).Name
        Dim woman = CertifiedFamily(New Woman With {.FirstName = "Ida", .IsWoman = True}).LivingIndividuals.Single()
        Dim open = Configuration.Current.ApplicationStatuses.Where(Function(s) s.ID = ApplicationStatusType.Open).Single()
        woman.StartNewApplication(New Application With {.ApplicationDate = Date.Today, .ApplicationStatus = open}, Family.GetFamily(woman.FamilyID))
        Dim reread = Family.GetFamily(woman.FamilyID).LivingIndividuals.Single().Application
        Return period & "|" & reread.ApplicationStatusID & " " & reread.ApplicationStatus.Name
    End Function

    ''' <summary>
    ''' Immunization Contact's save of a new contact (status Refer by ID, as the page defaults it) for a certified child's
    ''' application; the application read back holds it, and reopening finds its status by ID: "held status".
    ''' </summary>
    Public Function ImmunizationContactSaved() As String
        Dim application = CertifiedFamily(New Child With {.FirstName = "Kim", .IsChild = True}).LivingIndividuals.Single().Application
        Dim contact As New ImmunizationContact With {.Individual = application.Individual, .ContactDate = Date.Today,
            .ImmunizationStatus = Configuration.Current.ImmunizationStatuses.FirstOrDefault(Function(s) s.ID = ImmunizationContact.ImmunizationStatusEnum.Refer)}
        contact.AddOrUpdateImmunizationContact(application.ID)
        application.AddOrUpdateImmunizationContact(contact)
        Dim reopened = Family.GetFamily(application.Individual.FamilyID).LivingIndividuals.Single().Application.ImmunizationContact
        Return (reopened.ID = contact.ID) & " " & Configuration.Current.ImmunizationStatuses.Where(Function(s) s.ID = reopened.ctImmunizationStatusID).FirstOrDefault()?.Name
    End Function

End Class
