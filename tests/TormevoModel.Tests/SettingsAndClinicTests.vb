''' <summary>
''' Exercises configuration and clinic model rules. It saves the system configuration and reads it
''' back from the server, and opens and saves System Settings as the administrator. It covers
''' algorithm validation and per-domain name uniqueness, replacement of sanctioned individuals,
''' active vendor alerts, and BMI and age arithmetic. It also checks copied health conditions,
''' clinic alternate IDs and case file saves. Work that touches stored data goes through a
''' SettingsClient from the shared fixture, and the pure calculations are called directly.
''' </summary>
<Collection("DataServices")>
Public Class SettingsAndClinicTests

    Private ReadOnly m_Client As SettingsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of SettingsClient)()
    End Sub

    <Fact>
    Public Sub SavedSystemConfigurationIsWhatTheServerAnswersNext()
        Dim saved = m_Client.SaveSystemTitle("WIC of Tormevo")
        Assert.Equal("WIC of Tormevo", saved.Item1)
        ' Item2 tells whether the reread configuration carries a LastUpdatedDate after the save.
        Assert.True(saved.Item2)
    End Sub

    ''' <summary>System Settings, signed in as the seeded administrator: its load finds each selection and list it reads, the seeded values pass its Validate, and its save keeps them.</summary>
    <Fact>
    Public Sub SystemSettingsOpenWithTheSeededSelectionsAndSave()
        ' The expected text reads: frequency 1 named Monthly, four list checks passed, the state
        ' data read, the settings valid, and the save stamped by admin keeping frequency 1.
        Assert.Equal("1 Monthly|True True True True|True|True|admin 1", m_Client.OpenAndSaveSystemSettings())
    End Sub

    <Fact>
    Public Sub AlgorithmsAreValidatedAndTheirNamesAreUniquePerDomain()
        Dim message As String = Nothing
        ' A name without a formula fails Validate, and the reason comes back through the ByRef
        ' message.
        Assert.False(New Algorithm With {.Name = "Growth"}.Validate(message))
        Assert.Equal("The calculation needs a formula.", message)
        Dim id = m_Client.SaveAlgorithm("Growth", Lookup.AlgorithmDomain.Domain.Rebate, "A * 2")

        ' A leading space and lower case still match the saved Growth in the Rebate domain.
        Assert.True(m_Client.IsDuplicateName(" growth", Lookup.AlgorithmDomain.Domain.Rebate))
        ' The same name in another domain does not count as a duplicate.
        Assert.False(m_Client.IsDuplicateName("growth", Lookup.AlgorithmDomain.Domain.ClinicAssignment))
        Assert.Equal("A * 2", m_Client.Formula(id))
        ' Formula for ID 0 is expected to answer N/A.
        Assert.Equal("N/A", m_Client.Formula(0))
    End Sub

    <Fact>
    Public Sub SavingSanctionedIndividualsReplacesThoseSavedBefore()
        ' Saving {1, 2} and then {2, 3} for case sanction 71 leaves only {2, 3}, so each save
        ' replaces the earlier list instead of adding to it.
        Assert.Equal({2, 3}, m_Client.SaveSanctionedIndividuals(71, {1, 2}, {2, 3}))
    End Sub

    <Fact>
    Public Sub DismissedOrInactiveVendorAlertsAreNotActive()
        ' Of three alerts for vendor 31, only the one neither dismissed nor inactive is answered.
        Assert.Equal({"Open"}, m_Client.ActiveAlertTitles(31, {"Open", "Dismissed", "Inactive"}))
    End Sub

    <Fact>
    Public Sub BmiIsTakenInTheUnitsMeasuredAndIsZeroWithoutAHeight()
        Dim weight As New Weight With {.TotalWeightInOunces = 2400, .TotalWeightInKiloGrams = 70}
        ' 2400 oz is 150 lb, and 703 × 150 / 65² ≈ 24.96, expected as 25.0, so the result is
        ' rounded to one decimal.
        Assert.Equal(25.0D, AnthropometricContact.GetBMI(New Length With {.TotalInches = 65}, weight, True))
        ' 70 / 1.75² ≈ 22.86, expected as 22.9.
        Assert.Equal(22.9D, AnthropometricContact.GetBMI(New Length With {.TotalCentimeters = 175}, weight, False))
        ' A Length with no measurement yields 0 instead of dividing by zero.
        Assert.Equal(0D, AnthropometricContact.GetBMI(New Length, weight, False))
    End Sub

    <Fact>
    Public Sub AgeCompletesAMonthOnTheDayOfBirthAndAnInfantYearSpansLeapDays()
        ' 3/15 to 4/14 falls one day short of a month, so the age is 0 months.
        Assert.Equal(0, New Age(#3/15/2023#, #4/14/2023#).AgeInMonths)
        Assert.Equal(13, New Age(#3/15/2023#, #4/15/2024#).AgeInMonths)
        ' A year from 3/1/2023 spans 2/29/2024 and gives 366 days; a year from 3/1/2022 has no
        ' leap day and gives 365.
        Assert.Equal(366, Age.GetDaysInYearToDetermineInfantWicCategory(#3/1/2023#))
        Assert.Equal(365, Age.GetDaysInYearToDetermineInfantWicCategory(#3/1/2022#))
    End Sub

    <Fact>
    Public Sub CleanHealthConditionsAreCopiesOfThoseOfTheTypeAndCategory()
        Dim original As New Lookup.HealthCondition With {.ID = 1, .HealthConditionTypeID = 1, .WicCategories = New List(Of WicCategory) From {WicCategory.Pregnant}}
        Dim config As New Configuration With {.HealthConditions = New List(Of Lookup.HealthCondition) From {
            original, New Lookup.HealthCondition With {.ID = 2, .HealthConditionTypeID = 2}, New Lookup.HealthCondition With {.ID = 3, .HealthConditionTypeID = 1}}}

        Dim copies = config.GetCleanCopyOfHealthConditions(1, WicCategory.Pregnant)
        ' Changing a copy must not reach the configuration's condition, as the Null check below
        ' shows.
        copies(0).CommentThreadID = 9

        ' ID 2 has another type; ID 3 lists no categories and is still returned.
        Assert.Equal({1, 3}, copies.Select(Function(c) c.ID))
        ' ID 1 is limited to Pregnant and drops out for Child, while ID 3 stays.
        Assert.Equal({3}, config.GetCleanCopyOfHealthConditions(1, WicCategory.Child).Select(Function(c) c.ID))
        Assert.Null(original.CommentThreadID)
    End Sub

    <Fact>
    Public Sub ClinicAlternateIDLosesTheLeadingAgencyID()
        ' "12" prefixes 1203, so the clinic part is "03"; "7" does not prefix it, so all of "1203"
        ' is kept.
        Assert.Equal("03", New Clinic With {.AlternateId = 1203, .LocalAgency = New LocalAgency With {.AlternateId = "12"}}.GetClinicAlternateIDByTruncatingLocalAgencyAlternateID())
        Assert.Equal("1203", New Clinic With {.AlternateId = 1203, .LocalAgency = New LocalAgency With {.AlternateId = "7"}}.GetClinicAlternateIDByTruncatingLocalAgencyAlternateID())
    End Sub

    <Fact>
    Public Sub CaseInvestigationAndCaseSanctionAreSavedOnTheCaseFile()
        Assert.Equal("Reported program abuse|Disqualification|90", m_Client.SaveCaseInvestigationAndSanction(WICID:=43101))
    End Sub

End Class

''' <summary>The settings, algorithm, sanction and alert calls of the tests, made in the client's domain.</summary>
Public Class SettingsClient
    Inherits MarshalByRefObject

    ''' <summary>Saves the title on the current settings; returns the title the server then answers, and whether it stamped the save.</summary>
    Public Function SaveSystemTitle(Title As String) As Tuple(Of String, Boolean)
        SystemConfiguration.Current.SystemTitle = Title
        SystemConfiguration.Current.Save()
        ' Reread through the common data service instead of Current, so the answer reflects what
        ' the server stored.
        Dim kept = DataServicesFactory.GetCommonDataservice().GetSystemConfiguration()
        Return Tuple.Create(kept.SystemTitle, kept.LastUpdatedDate.HasValue)
    End Function

    ''' <summary>
    ''' Signs in as the seeded administrator and opens System Settings as its LoadData reads them (the issuance frequency the
    ''' settings name, Single among the configuration's; the other code lists, void reasons and peer groups; the state's
    ''' certification function order and holidays), then saves as its Save does once its Validate passes, stamped with the
    ''' user: "frequency|lists read|state read|valid|saved by, frequency".
    ''' </summary>
    Public Function OpenAndSaveSystemSettings() As String
        Dim result As AppUser.ReturnCode, status As AssociatedLocationStatus, needsInternalLogin As Boolean, errorMessage As String = Nothing
        ' Sign-in and GetWorkLocation must run first, because LoggedInUser and SelectedStateAgency
        ' are read below.
        AppUser.AuthenticateUser("admin", "Admin123!", result, status, needsInternalLogin, errorMessage)
        AppUser.GetWorkLocation()
        Dim settings = SystemConfiguration.Current, config = Configuration.Current, state = AppUser.SelectedStateAgency
        ' Single throws unless exactly one configured frequency has the settings' ID.
        Dim frequency = config.IssuanceFrequency.Where(Function(f) f.ID = settings.IssuanceFrequency).Single()
        ' Builds four words: whether all three configuration lists are loaded, whether any active
        ' void reasons exist, and whether any peer groups exist with and without MAR.
        Dim lists = {config.NewApplicantPriceAcceptanceMethods, config.ViolationReviewPeriodDefinitions, config.MultipleDisqualificationsImplementations}.All(Function(l) l IsNot Nothing) & " " &
            Lookup.FIVoidReason.GetActiveFIVoidReasons().Any() & " " & PeerGroup.GetAllPeerGroups().Any() & " " & PeerGroup.GetPeerGroupsExcludingMAR().Any()
        ' Every certification function order of the state must carry its NavPage, the state must
        ' have holidays, and at least one state agency must exist.
        Dim stateRead = ClinicFunctionOrder.GetClinicCertificationFunctionOrders(0, state.ID).All(Function(o) o.NavPage IsNot Nothing) AndAlso
            AppointmentModule.GetAllStateHolidays(state.ID).Any() AndAlso DataServicesFactory.GetCommonDataservice().GetStateAgencies().Take(1).SingleOrDefault() IsNot Nothing
        ' The checks are a grace period of 1 to 60 minutes, a nonzero CAP order advance and a
        ' non-blank submitted message.
        Dim valid = settings.SecurityPermissionsGracePeriodMinutes.GetValueOrDefault() > 0 AndAlso settings.SecurityPermissionsGracePeriodMinutes <= 60 AndAlso
            settings.PlaceCAPOrderInAdvanceDays.GetValueOrDefault() <> 0 AndAlso Not String.IsNullOrWhiteSpace(settings.VendorPortalApplicationSubmittedMessage)

        settings.IssuanceFrequency = frequency.ID
        ' The save is stamped with the signed-in user name and the current time.
        settings.LastUpdatedByUser = AppUser.LoggedInUser.UserName
        settings.LastUpdatedDate = Date.Now
        settings.Save()
        Dim kept = DataServicesFactory.GetCommonDataservice().GetSystemConfiguration()
        Return frequency.ID & " " & frequency.Name & "|" & lists & "|" & stateRead & "|" & valid & "|" & kept.LastUpdatedByUser & " " & kept.IssuanceFrequency
    End Function

    Public Function SaveAlgorithm(Name As String, Domain As Lookup.AlgorithmDomain.Domain, Display As String) As Integer
        ' The formula text goes with a single stack entry whose StackOrder is 1.
        Dim algorithm As New Algorithm With {.Name = Name, .ctAlgorithmDomainID = Domain, .AlgorithmDisplay = Display,
            .AlgorithmStack = New List(Of AlgorithmStack) From {New AlgorithmStack With {.StackOrder = 1}}}
        algorithm.Save()
        Return algorithm.ID
    End Function

    Public Function IsDuplicateName(Name As String, Domain As Lookup.AlgorithmDomain.Domain) As Boolean
        Return Algorithm.IsDuplicateName(Name, Domain)
    End Function

    Public Function Formula(ID As Integer) As String
        Return Algorithm.GetFormula(ID)
    End Function

    Public Function SaveSanctionedIndividuals(CaseSanctionID As Integer, First As Integer(), Second As Integer()) As Integer()
        SanctionedIndividual.SaveSanctionedIndividuals(First.ToList(), CaseSanctionID)
        SanctionedIndividual.SaveSanctionedIndividuals(Second.ToList(), CaseSanctionID)
        ' The IDs are sorted so that the comparison does not depend on the order they are stored
        ' in.
        Return SanctionedIndividual.GetSanctionedIndividualIDs(CaseSanctionID).OrderBy(Function(i) i).ToArray()
    End Function

    ''' <summary>Saves an active alert per title ("Dismissed" dismissed, "Inactive" inactive); returns the active ones' titles.</summary>
    Public Function ActiveAlertTitles(VendorID As Integer, Titles As String()) As String()
        For Each title In Titles
            ' "Inactive" clears IsActive and "Dismissed" sets IsDismissed; any other title is
            ' saved active and not dismissed.
            Call New AlertVendor With {.VendorID = VendorID, .Title = title, .IsActive = title <> "Inactive", .IsDismissed = title = "Dismissed"}.Save()
        Next
        Return AlertVendor.GetActiveAlertsforVendor(VendorID).Select(Function(a) a.Title).ToArray()
    End Function

    ''' <summary>
    ''' Case Investigation's and Case Sanction's saves on a new case file, each with the first reason, type and term the
    ''' configuration offers; the case file reopened, each found again by ID as the pages reopen them: "reason|type|term days".
    ''' </summary>
    Public Function SaveCaseInvestigationAndSanction(WICID As Integer) As String
        Dim config = Configuration.Current
        ' A new case file, so the Single calls below find only the records saved here.
        Dim file = CaseFile.CreateCaseFile(WICID)
        CaseInvestigation.Save(New CaseInvestigation With {.CaseFileID = file.ID, .ctCaseInvestigationReasonID = config.CaseInvestigationReasons.First().ID})
        ' The first term's Days also set the estimated range, from today to today plus Days,
        ' stored as short-date text.
        Dim term = config.SanctionTerms.First()
        CaseSanction.Save(New CaseSanction With {.CaseFileID = file.ID, .ctSanctionTypeID = config.SanctionTypes.First().ID, .ctSanctionTermID = term.ID,
                                                 .EstTermDate = Date.Today.ToShortDateString() & " - " & Date.Today.AddDays(term.Days).ToShortDateString()})
        ' Reopened by ID, so the investigation and sanction come from the stored case file and not
        ' from the saved objects.
        Dim reopened = CaseFile.GetCaseFile(file.ID)
        Dim sanction = reopened.CaseSanctions.Single()
        ' The names and days are looked up in the configuration by the IDs that were stored.
        Return reopened.CaseInvestigations.Single().CaseInvestigationReason.Name & "|" &
            config.SanctionTypes.Single(Function(t) t.ID = sanction.ctSanctionTypeID).Name & "|" & config.SanctionTerms.Single(Function(t) t.ID = sanction.ctSanctionTermID).Days
    End Function

End Class
