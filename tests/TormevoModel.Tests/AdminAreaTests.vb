<Collection("DataServices")>
Public Class AdminAreaTests

    Private ReadOnly m_Client As AdminAreaClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of AdminAreaClient)()
    End Sub

    <Fact>
    Public Sub ApprovedRolesAreAssignedAndLeaveThePendingList()
        Assert.Equal("1 0 True", m_Client.RequestAndApproveRole("adm-approve", 8801))
    End Sub

    <Fact>
    Public Sub DenialNeedsAReasonAndMarksTheApprovalDenied()
        Assert.Equal("False True Moved away 0", m_Client.RequestAndDenyRole("adm-deny", 8802, "Moved away"))
    End Sub

    <Fact>
    Public Sub UsersOfARoleAreCountedOnce()
        Assert.Equal(2, m_Client.UsersHoldingNewRole("adm-role-a", "adm-role-b"))
    End Sub

    <Fact>
    Public Sub ForcedCheckInsAreTheMachinesCheckOutsCheckedInByAUser()
        Assert.Equal("1 0", m_Client.ForcedCheckIns("ADM-HUB-1", "adm-hub-2"))
    End Sub

    <Fact>
    Public Sub AutomatedProcessKeepsOneFormulaSupplierLink()
        Assert.Equal("True 6", m_Client.LinkSupplierTwice(7701, 5, 6))
    End Sub

    <Fact>
    Public Sub ReferenceTableRecordsAreKeptUnderTheTableName()
        Assert.Equal("2 Teal", m_Client.ReferenceTableRoundTrip("adm_Colour"))
    End Sub

    <Fact>
    Public Sub AppointmentsAreCountedByPurposeWithinTheRange()
        Assert.Equal("2 1 1", m_Client.AppointmentCountsByPurpose(9101))
    End Sub

    <Fact>
    Public Sub CheckInsAndCheckOutsMakeTheDaySummary()
        Assert.Equal("3 2 1 1", m_Client.CheckInAndOutSummary(9102))
    End Sub

    <Fact>
    Public Sub UpcomingTelehealthAppointmentsAreTodaysAndLatersOnly()
        Assert.Equal("1 False", m_Client.UpcomingTelehealth(9103))
    End Sub

    <Fact>
    Public Sub CndsRegistryCreatesFindsAndMergesPersons()
        Assert.Equal("True True 1 True False", m_Client.CndsRegistry("Adminia", "Registry"))
    End Sub

    <Fact>
    Public Sub NewApplicationIsSavedInItsWicCategory()
        Assert.Equal("1 1 8804", m_Client.StartNewApplication(8804))
    End Sub

    <Fact>
    Public Sub AlternatingQuantityDefinitionReplacesTheEarlierOne()
        Assert.Equal("5 1 7", m_Client.AlternatingQuantitiesReplaced())
    End Sub

    <Fact>
    Public Sub MailMergeFillsTheTemplateFieldsFromTheQueuedFamily()
        Assert.Contains("Your WIC ID is ADM-5501 at clinic 17, &lt;Unknown Field&gt;.", m_Client.FamilyMailMerge("ADM-5501", 17))
    End Sub


    ''' <summary>Maintain news: a saved news item opens for editing (typed as the screen assigns it).</summary>
    <Fact>
    Public Sub NewsItemOpensForEditing()
        Assert.Equal("Clinic closed 3301", m_Client.SavedNewsTitle("Clinic closed 3301"))
    End Sub

    ''' <summary>Print labels: the label sheets come from their code table (seeded).</summary>
    <Fact>
    Public Sub LabelSheetsComeFromTheirCodeTable()
        Assert.Contains("3x10", m_Client.LabelSheets())
    End Sub

    ''' <summary>Data sync and the clinic list: a checked-out clinic is reported with its machine; a checked-in one is not.</summary>
    <Fact>
    Public Sub CheckedOutClinicIsReported()
        Assert.Equal("True LAPTOP-3302 False", m_Client.CheckOutClinic(ClinicID:=3302, MachineName:="LAPTOP-3302"))
    End Sub

    ''' <summary>Reference tables: a seeded code table not edited yet comes back with its rows and columns.</summary>
    <Fact>
    Public Sub SeededCodeTableComesBackAsAReferenceTable()
        Assert.Equal("ID Colorado CO", m_Client.ReferenceTableFirstRow("lkState"))
    End Sub

End Class

''' <summary>The administration calls of the tests, made in the client's domain.</summary>
Public Class AdminAreaClient
    Inherits MarshalByRefObject

    Private Shared Function NewUser(UserName As String) As Integer
        Return DataServicesFactory.GetSecurityDataservice().SaveAppUser(New AppUser With {.UserName = UserName, .FirstName = "Pat", .LastName = UserName, .IsActive = True, .StartDate = Date.Today})
    End Function

    Private Shared Function NewRole(Name As String) As AppRole
        Dim role As New AppRole With {.Name = Name, .IsActive = True}
        role.SaveAppRole()
        Return role
    End Function

    ''' <summary>
    ''' Asks for a new role at the agency (as UserRoleAssociation does), finds it by user name and
    ''' role (as RoleApproval searches) and approves it: "found left assigned".
    ''' </summary>
    Public Function RequestAndApproveRole(UserName As String, LocalAgencyID As Integer) As String
        Dim userID = NewUser(UserName)
        Dim role = NewRole(UserName & " role")
        AppUserAppRoleClinicApproval.SaveOrUpdateAppUserAppRoleClinicApprovals(New List(Of AppUserAppRoleClinicApproval) From {
            New AppUserAppRoleClinicApproval With {.AppUserID = userID, .AppRoleID = role.ID, .LocalAgencyID = LocalAgencyID, .FTE = "1"}})
        Dim search As New RoleApproval With {.UserID = UserName, .ExactUserID = True}
        Dim found = search.GetList(New List(Of Integer) From {LocalAgencyID}, New List(Of Integer), New List(Of Integer) From {role.ID}, False)
        search.ApproveRoles(found)
        Dim left = search.GetList(New List(Of Integer) From {LocalAgencyID}, New List(Of Integer), New List(Of Integer), False).Count
        Dim assigned = AppUserAppRoleClinic.GetAppUserAppRoleClinicsByUserSystemID(userID).Any(Function(a) a.AppRoleID = role.ID AndAlso a.LocalAgencyID = LocalAgencyID)
        Return found.Count & " " & left & " " & assigned
    End Function

    ''' <summary>Denies a requested role first without and then with a reason: "saved-without-reason denied reason left".</summary>
    Public Function RequestAndDenyRole(UserName As String, LocalAgencyID As Integer, Reason As String) As String
        Dim userID = NewUser(UserName)
        Dim role = NewRole(UserName & " role")
        Dim approvalID = AppUserAppRoleClinicApproval.SaveOrUpdateAppUserAppRoleClinicApprovals(New List(Of AppUserAppRoleClinicApproval) From {
            New AppUserAppRoleClinicApproval With {.AppUserID = userID, .AppRoleID = role.ID, .LocalAgencyID = LocalAgencyID}}).Single().RecordId
        Dim search As New RoleApproval
        Dim denial As New RoleApprovalDenial With {.DeniedItems = New List(Of AppUserAppRoleClinicApproval) From {search.GetApprovalByID(approvalID)}}
        Dim withoutReason = denial.UpdateDeniedItems().Single().Success
        denial.Reason = Reason
        denial.UpdateDeniedItems()
        Dim stored = search.GetApprovalByID(approvalID)
        Dim left = search.GetList(New List(Of Integer) From {LocalAgencyID}, New List(Of Integer), New List(Of Integer), False).Count
        Return withoutReason & " " & stored.IsDenied & " " & stored.DeniedReason & " " & left
    End Function

    ''' <summary>Assigns a new role to two users, one of them twice; how many users the role counts.</summary>
    Public Function UsersHoldingNewRole(FirstUserName As String, SecondUserName As String) As Integer
        Dim role = NewRole(FirstUserName & " shared role")
        Dim first = NewUser(FirstUserName)
        Dim second = NewUser(SecondUserName)
        AppUserAppRoleClinic.SaveOrUpdateAppUserAppRoleClinics(New List(Of AppUserAppRoleClinic) From {
            New AppUserAppRoleClinic With {.AppUserID = first, .AppRoleID = role.ID, .ClinicID = 1},
            New AppUserAppRoleClinic With {.AppUserID = first, .AppRoleID = role.ID, .ClinicID = 2},
            New AppUserAppRoleClinic With {.AppUserID = second, .AppRoleID = role.ID, .ClinicID = 1}})
        Return InventorySurvey.GetAppUsersByRole(role.ID).Count
    End Function

    ''' <summary>
    ''' Checks in by force one of two check-outs of the first machine and one of the second's
    ''' checked in by nobody: "forced-of-first forced-of-second".
    ''' </summary>
    Public Function ForcedCheckIns(FirstMachine As String, SecondMachine As String) As String
        Checkout.ForceCheckIn(New List(Of Checkout) From {
            New Checkout With {.MachineName = FirstMachine, .CheckOutDate = Date.Today, .CheckInDate = Date.Today, .CheckInByAppUserID = 1},
            New Checkout With {.MachineName = FirstMachine, .CheckOutDate = Date.Today},
            New Checkout With {.MachineName = SecondMachine, .CheckOutDate = Date.Today}})
        Return Checkout.GetForcedCheckIns(FirstMachine.ToLower()).Count & " " & Checkout.GetForcedCheckIns(SecondMachine).Count
    End Function

    ''' <summary>Links the task to one supplier, then another: "same-link supplier".</summary>
    Public Function LinkSupplierTwice(AutomatedProcessID As Integer, FirstSupplierID As Integer, SecondSupplierID As Integer) As String
        Dim first = FormulaSupplierToAutomatedProcess.InsertOrUpdateFormulaSupplierToAutomatedProcess(FirstSupplierID, AutomatedProcessID)
        Dim second = FormulaSupplierToAutomatedProcess.InsertOrUpdateFormulaSupplierToAutomatedProcess(SecondSupplierID, AutomatedProcessID)
        Return (first = second) & " " & FormulaSupplierToAutomatedProcess.GetFormulaSupplierToAutomatedProcess(AutomatedProcessID).FormulaSupplierID
    End Function

    ''' <summary>Keeps a reference table of two colours and reads it back by name in other case: "rows second-name".</summary>
    Public Function ReferenceTableRoundTrip(TableName As String) As String
        Dim table As New System.Data.DataTable(TableName)
        table.Columns.Add("ID", GetType(Integer))
        table.Columns.Add("Name", GetType(String))
        table.Rows.Add(1, "Red")
        table.Rows.Add(2, "Teal")
        ReferenceTable.PersistReferenceTableData(table)
        Dim kept = ReferenceTable.GetRecordsForTable(TableName.ToUpper())
        Return kept.Rows.Count & " " & CStr(kept.Rows(1)("Name"))
    End Function

    Private Shared Function NewAppointment(ClinicID As Integer, Day As Date, Optional MadeTypeID As Integer = 1, Optional Cancelled As Boolean = False, Optional FamilyID As Integer = 0) As Appointment
        Return New Appointment With {.ClinicID = ClinicID, .ScheduledDate = Day, .ScheduledStartTime = New TimeSpan(9, 0, 0), .ScheduledEndTime = New TimeSpan(9, 30, 0),
            .AppointmentMadeTypeID = MadeTypeID, .IsCancelled = Cancelled, .AppointmentStatusID = If(Cancelled, 4, 1), .FamilyID = FamilyID}
    End Function

    ''' <summary>Keeps the appointments as the scheduling screens do; returns their IDs.</summary>
    Private Shared Function SaveAppointments(ParamArray Appointments As Appointment()) As List(Of Integer)
        Return DataServicesFactory.GetAppointmentDataService().SaveAppointments(Appointments.ToList())
    End Function

    ''' <summary>Two kept and one cancelled appointment in the month, one kept after it: "kept cancelled clinics".</summary>
    Public Function AppointmentCountsByPurpose(ClinicID As Integer) As String
        Dim first As New Date(2030, 3, 1)
        SaveAppointments(NewAppointment(ClinicID, first), NewAppointment(ClinicID, first.AddDays(10)), NewAppointment(ClinicID, first.AddDays(3), Cancelled:=True),
                         NewAppointment(ClinicID, first.AddMonths(1)))
        Dim counts = LocalAgency.GetAppointmentsCountByCustomDateRange(first, first.AddMonths(1).AddDays(-1), New List(Of Integer) From {ClinicID})
        Dim kept = counts.Where(Function(c) c.Item1 = LocalAgency.AppointmentPurposes.Appointment).Sum(Function(c) c.Item3)
        Dim cancelled = counts.Where(Function(c) c.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow).Sum(Function(c) c.Item3)
        Return kept & " " & cancelled & " " & counts.Select(Function(c) c.Item2).Distinct().Count()
    End Function

    ''' <summary>Checks in two of three appointments of the day and one out again: "appointments checked-in in-progress completed".</summary>
    Public Function CheckInAndOutSummary(ClinicID As Integer) As String
        Dim ids = SaveAppointments(NewAppointment(ClinicID, Date.Today, FamilyID:=41), NewAppointment(ClinicID, Date.Today, FamilyID:=41), NewAppointment(ClinicID, Date.Today, FamilyID:=42))
        AppointmentTiming.CheckInFamily(ClinicID, ids.Take(2).ToList(), 41, Date.Now)
        AppointmentTiming.CheckOutFamily(ClinicID, ids.Take(1).ToList(), Date.Now)
        Dim summary = ClinicAppointmentSummary.GetByClinicID(ClinicID, Date.Today)
        Return summary.Appointments & " " & summary.CheckedIn & " " & summary.InProgress & " " & summary.Completed
    End Function

    ''' <summary>A telehealth appointment today, one yesterday and an office one today; the update seen: "upcoming has-update".</summary>
    Public Function UpcomingTelehealth(ClinicID As Integer) As String
        SaveAppointments(NewAppointment(ClinicID, Date.Today, MadeTypeID:=3), NewAppointment(ClinicID, Date.Today.AddDays(-1), MadeTypeID:=3), NewAppointment(ClinicID, Date.Today))
        Dim upcoming = AppointmentModule.GetUpcomingTelehealthAppointments(New List(Of Integer) From {ClinicID})
        AppointmentModule.UpdateTelehealthAppointmentUpdateStatus(upcoming.Single().AppointmentID)
        Return upcoming.Count & " " & AppointmentModule.GetUpcomingTelehealthAppointments(New List(Of Integer) From {ClinicID}).Single().HasUpdate
    End Function

    ''' <summary>
    ''' Registers a person, looks it up and searches for it, registers a second and merges the
    ''' first into it: "created id-format matches found-and-merged first-still-there".
    ''' </summary>
    Public Function CndsRegistry(FirstName As String, LastName As String) As String
        Dim person As New Woman With {.ID = 8803, .FirstName = FirstName, .LastName = LastName, .DateOfBirth = New Date(1990, 5, 4)}
        Dim created = person.CreatePersonInCnds()
        Dim idFormat = System.Text.RegularExpressions.Regex.IsMatch(created.CreatedPerson.ParticipantId, "^\d{9}[A-Za-z]{1}$")
        Dim found = Individual.LookupPersonByCndsId(created.CreatedPerson.ParticipantId).CreatedPerson IsNot Nothing
        Dim matches = person.SearchPersonInCnds().MatchingPersons.Count
        Dim other As New Woman With {.ID = 8813, .FirstName = FirstName & "-b", .LastName = LastName, .DateOfBirth = New Date(1990, 5, 4)}
        Dim target = other.CreatePersonInCnds().CreatedPerson
        Dim merged = Individual.MergePersonInCnds(created.CreatedPerson.ParticipantId, target.ParticipantId, person.ID).IsSuccess
        Dim stillThere = Individual.LookupPersonByCndsId(created.CreatedPerson.ParticipantId).CreatedPerson IsNot Nothing
        Return created.IsSuccess & " " & idFormat & " " & matches & " " & (found AndAlso merged) & " " & stillThere
    End Function

    ''' <summary>Starts a woman's application in the pregnancy category: "applications category individual".</summary>
    Public Function StartNewApplication(IndividualID As Integer) As String
        Dim woman As New Woman With {.ID = IndividualID}
        woman.StartNewApplication(New Application(), woman, WicCategoryType.Pregnancy, Nothing)
        Dim kept = woman.GetApplications()
        Return kept.Count & " " & kept.Single().WICCategoryID & " " & kept.Single().IndividualID
    End Function

    ''' <summary>
    ''' Edit Alternating Quantities on the pregnant mother-of-multiples package, found as the page finds it, with milk subcategories
    ''' active today: two quantities defined, then one: "package kept month-1-quantity".
    ''' </summary>
    Public Function AlternatingQuantitiesReplaced() As String
        Dim package = FoodClassificationCalculation.GetFoodClassification(WICCategoryID.Pregnant, 7, 1, True)
        Dim milk = FoodSubcategory.GetFoodSubcategoriesActiveNow(401)
        FoodAlternatingQuantity.SaveAlternatingQuantityDefinition(package.ID, New List(Of FoodAlternatingQuantity) From {
            New FoodAlternatingQuantity With {.FoodSubcategoryID = milk(0).ID, .Month1Quantity = 2}, New FoodAlternatingQuantity With {.FoodSubcategoryID = milk(1).ID, .Month1Quantity = 3}})
        FoodAlternatingQuantity.SaveAlternatingQuantityDefinition(package.ID, New List(Of FoodAlternatingQuantity) From {
            New FoodAlternatingQuantity With {.FoodSubcategoryID = milk(0).ID, .Month1Quantity = 7}})
        Dim kept = FoodAlternatingQuantity.GetAlternatingQuantitiesByFoodClassificationID(package.ID)
        Return package.ID & " " & kept.Count & " " & kept.Single().Month1Quantity
    End Function

    ''' <summary>Merges a plain-text family template, one of whose fields no record has, for a queued family communication.</summary>
    Public Function FamilyMailMerge(WicId As String, ClinicID As Integer) As String
        Dim family As New Family With {.WicId = WicId, .ClinicID = ClinicID}
        family.UpdateFamilyDetailsOnSaveNewParticipants()
        Dim template As New CommunicationTemplate With {.Subject = "Reminder"}
        CommunicationTemplate.AddOrUpdateCommunicationTemplate(template, New CommunicationTemplateContent With {.Content = "Your WIC ID is <Wic Id> at clinic <FamilyClinicID>, <Unknown Field>."})
        Return CommunicationModule.FamilyCommunicationMailMerge(New CommunicationQueue With {.FamilyID = family.ID}, template)
    End Function

    Public Function SavedNewsTitle(Title As String) As String
        Dim id = DataServicesFactory.GetCommonDataService().SaveNews(New News With {.Title = Title, .ExpirationDate = Date.Today.AddDays(7)})
        Dim item As News = News.GetNewsbyId(id)
        Return item.Title
    End Function

    Public Function LabelSheets() As String
        Return String.Join(";", DataServicesFactory.GetCommonDataService().GetPrintLabelTypes().Select(Function(t) t.LabelsAcross & "x" & t.LabelsDown))
    End Function

    ''' <summary>Checks the clinic out to the machine, then in: "reported while out, machine, reported after check-in".</summary>
    Public Function CheckOutClinic(ClinicID As Integer, MachineName As String) As String
        Dim checkout As New Checkout With {.MachineName = MachineName, .CheckOutDate = Date.Now, .ClinicCheckouts = New List(Of ClinicCheckout) From {New ClinicCheckout With {.ClinicID = ClinicID}}}
        DataServicesFactory.GetDataSyncDataservice().SaveCheckouts(New List(Of Checkout) From {checkout})
        Dim reported = DataServicesFactory.GetCommonDataService().GetAllCheckoutedClinicIDs().Split(","c).Contains(ClinicID.ToString())
        Dim machine = DataServicesFactory.GetDataSyncDataservice().GetCheckOutInfo(ClinicID).Username
        Dim open = Checkout.GetAllCheckouts(MachineName).Single()
        open.CheckInDate = Date.Now
        Checkout.ForceCheckIn(New List(Of Checkout) From {open})
        Return reported & " " & machine & " " & DataServicesFactory.GetCommonDataService().GetAllCheckoutedClinicIDs().Split(","c).Contains(ClinicID.ToString())
    End Function

    ''' <summary>The first column's name, then the first row's name and abbreviation.</summary>
    Public Function ReferenceTableFirstRow(TableName As String) As String
        Dim records = ReferenceTable.GetRecordsForTable(TableName)
        Return records.Columns(0).ColumnName & " " & CStr(records.Rows(0)("Name")) & " " & CStr(records.Rows(0)("Abbreviation"))
    End Function

End Class
