''' <summary>
''' The income calculator, a family's and the calendar's booked appointments, the communication queue's family
''' rows and the chart of accounts' expense entries, through the model's business objects against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class IncomeAppointmentsQueueAndChartTests

    Private ReadOnly m_Client As IncomeAppointmentsQueueAndChartClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of IncomeAppointmentsQueueAndChartClient)()
    End Sub

    ''' <summary>
    ''' Income Overview: $20 an hour for 30 hours a week and $1,500 a month total $49,200 a year; that is over the guideline
    ''' of a family of 1 and within that of 3; a family of 10 gets the guideline of 8 and two more members; a size of 0 (which
    ''' the page flags and keeps) has no guideline and is not eligible; without the hourly pay the total is $18,000.
    ''' </summary>
    <Fact>
    Public Sub IncomeCalculatorTotalsTwoFrequenciesAndJudgesEachFamilySize()
        Assert.Equal("49200 Annual|1: 28953 False|3: 49303 True|10: 120528 True|0: 0 False|18000 True",
                     m_Client.Screen(FamilySizes:={1, 3, 10, 0}))
    End Sub

    ''' <summary>Family Appointments lists the family's booked appointments from today on with their person and type, and cancels one.</summary>
    <Fact>
    Public Sub FamilyAppointmentsListsAndCancelsTheFamilysBookedAppointments()
        Assert.Equal("2 Ida Certification,5 Ida Certification|5 Ida Certification", m_Client.ListAndCancelFamilyAppointments(LastName:="Booked47"))
    End Sub

    ''' <summary>The calendar's appointment search answers the booked row with its person and type; cancelled, it is gone.</summary>
    <Fact>
    Public Sub CalendarSearchAnswersBookedRowsWithTheirPersonAndCancelsThem()
        Assert.Equal("Una Pregnant Recertification|0", m_Client.SearchAndCancelOnTheCalendar(LastName:="Calendar47"))
    End Sub

    ''' <summary>The communication queue sorts the rows the case, issuance and referral pages queue (types 13, 11, 15) into Family.</summary>
    <Fact>
    Public Sub CommunicationQueueListsTheCaseIssuanceAndReferralRowsUnderFamily()
        Assert.Equal("11 Family,13 Family,15 Family", m_Client.QueueAndSortByArea(WicId:="Q47"))
    End Sub

    ''' <summary>
    ''' Chart of accounts: four expense entries (one program each for Food, NSA, FM Food and FM Admin) in one year are all
    ''' saved, each listed with its key; New Fund Conversion's Farmers Market Admin to Food then finds their programs.
    ''' </summary>
    <Fact>
    Public Sub FourExpenseEntriesAreSavedAndTheFarmersMarketConversionFindsTheirPrograms()
        Assert.Equal("47-471,47-472,47-473,47-474|474 -> 473", m_Client.AddExpensesAndConvert(StateFiscalYearID:=43004))
    End Sub

End Class

''' <summary>The calls of IncomeAppointmentsQueueAndChartTests, made in the client's domain.</summary>
Public Class IncomeAppointmentsQueueAndChartClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The Income Overview's contact with two rows, each added when the grid starts it and then filled in as IncomeDetailVM
    ''' fills it (a chosen frequency gives the duration of its calculation factor): the total and its period, then for each
    ''' family size "size: guideline eligible", then the total and eligibility once the hourly row is removed.
    ''' </summary>
    Public Function Screen(FamilySizes As Integer()) As String
        Dim contact As New IncomeContact With {.ContactDate = Date.Now}
        Dim hourly As New IncomeDetail, monthly As New IncomeDetail
        contact.AddIncomeDetail(hourly)
        contact.AddIncomeDetail(monthly)
        For Each row In {Tuple.Create(hourly, 1, 20D), Tuple.Create(monthly, 5, 1500D)}
            row.Item1.IncomeFrequency = Configuration.Current.IncomeFrequencies.Single(Function(f) f.ID = row.Item2)
            row.Item1.Duration = CInt(Math.Truncate(row.Item1.IncomeFrequency.CalculationFactor))
            row.Item1.Amount = row.Item3
        Next
        hourly.HoursPerWeek = 30
        Dim lines As New List(Of String) From {contact.TotalIncome.Value.ToString("0") & " " & contact.TotalIncomeFrequency.Name}
        For Each size In FamilySizes
            contact.FamilyCount = size
            lines.Add(size & ": " & contact.IncomeEligibleAmount.ToString("0") & " " & contact.IsIncomeEligible.Value)
        Next
        contact.FamilyCount = 1
        contact.RemoveIncomeDetail(hourly)
        lines.Add(contact.TotalIncome.Value.ToString("0") & " " & contact.IsIncomeEligible.Value)
        Return String.Join("|", lines)
    End Function

    ''' <summary>An appointment of the type at clinic 1 for the woman, the days from today, for half an hour from the hour.</summary>
    Private Function Booking(Woman As Individual, AppointmentTypeID As Integer, Days As Integer, Hour As Integer) As Appointment
        Return New Appointment With {.ClinicID = 1, .FamilyID = Woman.FamilyID, .IndividualID = Woman.ID, .AppointmentTypeID = AppointmentTypeID,
            .ScheduledDate = Date.Today.AddDays(Days), .ScheduledStartTime = TimeSpan.FromHours(Hour), .ScheduledEndTime = TimeSpan.FromHours(Hour + 0.5)}
    End Function

    Private Function ClinicCancelReasonID() As Integer
        Return Configuration.Current.AppointmentCancelReasons.First(Function(r) r.IsClinic AndAlso r.IsActive).ID
    End Function

    ''' <summary>
    ''' A woman's Certification appointments yesterday and in 2 and 5 days; Family Appointments lists them as it does (not
    ''' walk-ins, each with its living member), then cancels the first: "days first-name type" before | after.
    ''' </summary>
    Public Function ListAndCancelFamilyAppointments(LastName As String) As String
        Dim woman = Intake.NewWoman(1, "Ida", LastName)
        Assert.Empty(AppointmentModule.AddOrUpdateAppointments({-1, 2, 5}.Select(Function(d) Booking(woman, 29001, d, 9)).ToList(), True, True))
        Dim family = Tormevo.Model.Family.GetFamily(woman.FamilyID)
        Dim listed = Function() family.GetScheduledAppointmentsForIndividuals().Where(Function(a) Not a.IsWalkIn).OrderBy(Function(a) a.ScheduledDate).ToList()
        Dim shown = Function() String.Join(",", listed().Select(Function(a) (a.ScheduledDate - Date.Today).Days & " " &
            family.LivingIndividuals.Single(Function(i) i.ID = a.IndividualID).FirstName & " " & a.AppointmentType.Name))
        Dim before = shown()
        AppointmentModule.CancelAppointment(New List(Of Integer) From {listed().First().ID}, ClinicCancelReasonID(), True)
        Return before & "|" & shown()
    End Function

    ''' <summary>
    ''' A pregnant woman's Recertification in 9 days; the calendar's day data (GetDefaultAppointmentData, over the appointment
    ''' search) holds her row, read as its Appointment row reads it, then the calendar cancels it: "first-name category type|rows left".
    ''' </summary>
    Public Function SearchAndCancelOnTheCalendar(LastName As String) As String
        Dim family As New Family With {.ClinicID = 1, .lkLanguageSpokenID = Clinic.GetClinic(1).Configuration.lkLanguageSpokenID}
        Dim woman As New Woman With {.FirstName = "Una", .LastName = LastName, .DateOfBirth = #1993-03-03#, .IsWoman = True, .WicCategory = WicCategory.Pregnant}
        Assert.True(family.SaveFamilyAndIndividuals(New List(Of Individual) From {woman}))
        Assert.Empty(AppointmentModule.AddOrUpdateAppointments(New List(Of Appointment) From {Booking(woman, 29002, 9, 14)}, True, True))
        Dim criteria As New AppointmentSearchCriteriaBase With {.ClinicID = 1, .StartDate = Date.Today.AddDays(9), .EndDate = Date.Today.AddDays(9)}
        Dim rows = Function() AppointmentModule.GetDefaultAppointmentData(criteria).SelectMany(Function(d) d.Appointments).Where(Function(a) a.FamilyID = family.ID).ToList()
        Dim booked = rows().Single()
        Dim shown = booked.Individual.FirstName & " " & booked.Individual.GetWICCategoryName() & " " & booked.AppointmentType.Name
        AppointmentModule.CancelAppointment(New List(Of Integer) From {booked.ID}, ClinicCancelReasonID(), True)
        Return shown & "|" & rows().Count
    End Function

    ''' <summary>
    ''' Queues for a new family one unsent row of each type the pages queue (as Case Sanction queues its letter), then reads the
    ''' unsent queue as the queue page does (each row's type by ID, its functional area among all): "type area" of the family's rows.
    ''' </summary>
    Public Function QueueAndSortByArea(WicId As String) As String
        Dim family As New Family With {.WicId = WicId, .ClinicID = 1}
        family.UpdateFamilyDetailsOnSaveNewParticipants()
        For Each typeID In {13, 11, 15}
            CommunicationQueue.AddOrUpdateToCommunicationQueue(New CommunicationQueue With {.FamilyID = family.ID, .ClinicID = 1, .CommunicationTypeID = typeID,
                .ctCommunicationTemplateTypeID = 1, .CommunicationSent = False})
        Next
        Dim queue = DataServicesFactory.GetCommonDataService().GetUnsentCommunicationQueue().Where(Function(q) q.FamilyID = family.ID).ToList()
        Dim areas = CommunicationFunctionalArea.GetAllCommunicationFunctionalAreas()
        Dim types = queue.Select(Function(q) q.CommunicationTypeID).Distinct().Select(Function(id) CommunicationType.GetCommunicationTypeByID(id)).ToList()
        Return String.Join(",", queue.Select(Function(q) types.First(Function(t) t.ID = q.CommunicationTypeID)).OrderBy(Function(t) t.ID).
            Select(Function(t) t.ID & " " & areas.First(Function(a) a.ID = t.CommunicationFunctionalAreaID).Name))
    End Function

    ''' <summary>
    ''' Maintain Chart of Accounts' Add Expense four times in the year, one program code (level 2) for each expense category under
    ''' one division (level 1), each refused as the popup refuses a duplicate (its entry's key equal to one listed); then the
    ''' year's expense keys, and New Fund Conversion's Farmers Market Admin to Food: the program codes of its source and target.
    ''' </summary>
    Public Function AddExpensesAndConvert(StateFiscalYearID As Integer) As String
        Dim division = Level1.AddorUpdateLevel1(New Level1 With {.Name = "WIC 47", .Code = "47", .IsEnabled = True})
        Dim expenses = Function() LevelInfo.GetLevelInfosbyFiscalYearId(StateFiscalYearID).Where(Function(l) l.IsExpense.GetValueOrDefault()).ToList()
        For Each category In [Enum].GetValues(GetType(StateCostReporting.ExpenseandRevenueCategories)).Cast(Of StateCostReporting.ExpenseandRevenueCategories)()
            Dim program = Level2.AddorUpdateLevel2(New Level2 With {.Name = category.ToString(), .Code = "47" & CInt(category), .IsEnabled = True})
            Dim entry As New LevelInfo With {.FiscalYearID = StateFiscalYearID, .FundID = Fund.GetAllFunds().First().ID, .Level1ID = division, .Level2ID = program,
                .ExpenseRevenueCategoryID = category, .IsExpense = True}
            If expenses().Any(Function(l) l.LevelInfoString = entry.LevelInfoString) Then Return "refused " & category.ToString()
            entry.Save()
        Next
        Dim programOf = Function(category As Integer) LevelInfo.GetLevelInfoByID(
            LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(StateFiscalYearID, category).ID).Level2.Code
        Return String.Join(",", expenses().Select(Function(l) l.LevelInfoString)) & "|" &
            programOf(StateCostReporting.ExpenseandRevenueCategories.FMAdmin) & " -> " & programOf(StateCostReporting.ExpenseandRevenueCategories.FMFood)
    End Function

End Class
