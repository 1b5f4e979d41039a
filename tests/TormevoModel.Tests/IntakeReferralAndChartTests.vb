''' <summary>
''' Intake of a participant parent/guardian with a proof of identity, a printed referral notice's queue row and the
''' Add Revenue/Expense duplicate check, through the model's business objects against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class IntakeReferralAndChartTests

    Private ReadOnly m_Client As IntakeReferralAndChartClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of IntakeReferralAndChartClient)()
    End Sub

    ''' <summary>The intake list offers a "no proof" choice (so a proof is required) and the picked proof is read back.</summary>
    <Fact>
    Public Sub AParticipantParentGuardianIsSavedWithHisProofOfIdentity()
        Assert.Equal("True|True 1 Driver's license or state ID", m_Client.SaveParticipantParentWithProof(LastName:="Proof53"))
    End Sub

    ''' <summary>The printed referral notice's row names the member's family, listed with its parent/guardian's name.</summary>
    <Fact>
    Public Sub APrintedReferralNoticeIsQueuedForTheFamilyOfItsMember()
        Assert.Equal("Rita Referral53", m_Client.PrintReferralNotice(LastName:="Referral53"))
    End Sub

    ''' <summary>'47-471' Food is saved, then refused as a duplicate; with a level 3 code it is a new entry and saved.</summary>
    <Fact>
    Public Sub AddExpenseRefusesAnEntryThatExists()
        Assert.Equal("saved,refused,saved|47-471,47-471-1", m_Client.AddExpenseThrice(StateFiscalYearID:=43003))
    End Sub

End Class

''' <summary>The calls of IntakeReferralAndChartTests, made in the client's domain.</summary>
Public Class IntakeReferralAndChartClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Intake (ApplicantVM.OnSave) of a family whose parent/guardian 1 is a participant with the first real proof of the adults'
    ''' list (ConfigurationVM.AdultIdentityDocuments: types 1, 2 and 6): whether the list has a "no proof" choice (which makes
    ''' the proof required, ParentGuardianControlVM), then "participant document-ID document-name" of the family read back.
    ''' </summary>
    Public Function SaveParticipantParentWithProof(LastName As String) As String
        Dim documents = Configuration.Current.IdentityDocuments
        Dim proof = documents.First(Function(d) {1, 2, 6}.Contains(d.IdentityDocumentTypeID) AndAlso Not d.IsNoProof.GetValueOrDefault())
        Dim created As New Family With {.ClinicID = 1, .ParentGuardian1 = New ParentGuardianCareTaker With {.FirstName = "Pia", .LastName = LastName,
            .DateOfBirth = #1988-02-02#, .IsParticipant = True, .IdentityDocument = proof}}
        Assert.True(created.SaveFamilyAndIndividuals(New List(Of Individual) From {New Woman With {.FirstName = "Pia", .LastName = LastName, .DateOfBirth = #1988-02-02#, .IsWoman = True}}))
        Dim guardian = Family.GetFamily(created.ID).ParentGuardian1
        Return documents.Any(Function(d) d.IsNoProof.GetValueOrDefault()) & "|" & guardian.IsParticipant & " " & guardian.IdentityDocumentID & " " & guardian.IdentityDocument.Name
    End Function

    ''' <summary>
    ''' Referral Contact saves a referral of the family's woman (the contact with its detail), reads the family's referral history
    ''' and prints the notice of its row (OnPrintReferralNotificationFormPrinted: a type-15 row of the contact person's family);
    ''' the parent/guardian's name of the row's family as Manage Communication Queue reads it (GetMultipleFamilies).
    ''' </summary>
    Public Function PrintReferralNotice(LastName As String) As String
        Dim created As New Family With {.ClinicID = 1, .ParentGuardian1 = New ParentGuardianCareTaker With {.FirstName = "Rita", .LastName = LastName}}
        Dim woman As New Woman With {.FirstName = "Rosa", .LastName = LastName, .DateOfBirth = #1995-05-05#, .IsWoman = True}
        Assert.True(created.SaveFamilyAndIndividuals(New List(Of Individual) From {woman}))
        Assert.True(ReferralContact.SaveReferralContact(New List(Of ReferralContact) From {New ReferralContact With {.IndividualID = woman.ID,
            .ReferralContactDetails = New List(Of ReferralContactDetail) From {New ReferralContactDetail With {.NotificationDate = Date.Today}}}}))
        Dim contact = ReferralContact.GetFamilyReferralHistory(New List(Of Integer) From {woman.ID}).Single()
        Dim row As New CommunicationQueue With {.ctCommunicationTemplateTypeID = 1, .CommunicationTypeID = 15, .IndividualID = contact.IndividualID,
            .FamilyID = contact.Individual.FamilyID, .ClinicID = 1, .TemplateEnumID = 35, .CommunicationSent = True, .CommunicationSentMail = True}
        Assert.True(CommunicationQueue.AddOrUpdateToCommunicationQueueResults(row, "<FlowDocument />"))
        Return DataServicesFactory.GetFamilyDataservice().GetMultipleFamilies(New List(Of Integer) From {row.FamilyID.Value}).Single().ParentGuardian1.FullName
    End Function

    ''' <summary>
    ''' Add Expense as the popup checks and saves it: the entry built from its fund, level and category IDs (GetLevelInfo) is
    ''' refused when its key is among the year's listed expense keys (as Maintain Chart of Accounts hands them over), else saved.
    ''' '47-471' Food twice, then with a level 3 code: the outcomes | the year's expense keys.
    ''' </summary>
    Public Function AddExpenseThrice(StateFiscalYearID As Integer) As String
        Dim division = Level1.AddorUpdateLevel1(New Level1 With {.Name = "WIC 53", .Code = "47", .IsEnabled = True})
        Dim program = Level2.AddorUpdateLevel2(New Level2 With {.Name = "Food 53", .Code = "471", .IsEnabled = True})
        Dim site = Level3.AddorUpdateLevel3(New Level3 With {.Name = "Site 53", .Code = "1", .IsEnabled = True})
        Dim listed = Function() LevelInfo.GetLevelInfosbyFiscalYearId(StateFiscalYearID).Where(Function(l) l.IsExpense.GetValueOrDefault()).Select(Function(l) l.LevelInfoString).ToList()
        Dim outcomes As New List(Of String)
        For Each level3 In New Integer?() {Nothing, Nothing, site}
            Dim entry As New LevelInfo With {.FiscalYearID = StateFiscalYearID, .FundID = 1, .Level1ID = division, .Level2ID = program, .Level3ID = level3,
                .ExpenseRevenueCategoryID = StateCostReporting.ExpenseandRevenueCategories.Food, .IsExpense = True}
            Dim refused = listed().Contains(entry.LevelInfoString)
            If Not refused Then entry.Save()
            outcomes.Add(If(refused, "refused", "saved"))
        Next
        Return String.Join(",", outcomes) & "|" & String.Join(",", listed())
    End Function

End Class
