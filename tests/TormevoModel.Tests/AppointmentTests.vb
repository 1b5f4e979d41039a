''' <summary>
''' Exercises appointment scheduling through AppointmentClient, which the shared DataServices
''' fixture creates so that each call runs in the client's domain against the data store. Each
''' client method builds model objects, saves them through AppointmentModule or the model's own save
''' methods, and then reads the store back. The results come back as plain IDs, counts or strings
''' that cross the domain boundary. Tests in the collection share one store, so each keeps to its
''' own clinic, family and appointment numbers. Within a test, the saves must come before the reads
''' that check them.
''' </summary>
<Collection("DataServices")>
Public Class AppointmentTests

    Private ReadOnly m_Client As AppointmentClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of AppointmentClient)()
    End Sub

    <Fact>
    Public Sub ClinicHoursTemplateKeepsTheSlotsOfItsLastSaveAndItsNameIsTaken()
        ' A first save with ID 0 creates the template with two slots; the second save passes the
        ' returned template ID, so it updates that same template with one slot.
        Dim firstSave = m_Client.SaveClinicHoursTemplate(91, "Summer Hours", 2)
        Dim secondSave = m_Client.SaveClinicHoursTemplate(91, "Summer Hours", 1, firstSave(0))

        ' Three values are expected: the template ID followed by the two slot IDs.
        Assert.Equal(3, firstSave.Length)
        Assert.Equal(firstSave(0), secondSave(0))
        ' A count of 1 shows that the second save replaced the template's slots rather than adding
        ' to them.
        Assert.Equal(1, m_Client.SlotCount(firstSave(0)))
        ' The name matches despite the different case, but only within clinic 91.
        Assert.True(m_Client.TemplateNameExists("summer hours", 91))
        Assert.False(m_Client.TemplateNameExists("summer hours", 92))
    End Sub

    <Fact>
    Public Sub CancelledAppointmentsAreNoLongerFutureFamilyAppointments()
        ' The IDs come back in the order the future-appointment search returns them, so index 0 is
        ' the first one listed.
        Dim ids = m_Client.CheckInWalkIns(77, Date.Today.AddDays(3), Date.Today.AddDays(4))

        m_Client.Cancel(ids(0))

        Assert.Equal({ids(1)}, m_Client.FutureAppointmentIDs(77))
    End Sub

    <Fact>
    Public Sub AppointmentOverlappingTheSameStaffMembersBookingIsNotSaved()
        ' Book returns the IDs left unsaved, so an empty result means the 9:00-10:00 booking was
        ' stored.
        Assert.Empty(m_Client.Book(500, 9, 10))
        ' 9:30-10:30 overlaps the stored booking of the same staff member on the same day, so it
        ' is refused and -1 is reported.
        Assert.Equal({-1}, m_Client.Book(501, 9.5, 10.5))
        ' 10:00-11:00 only touches the stored booking's end, which the test expects to be allowed.
        Assert.Empty(m_Client.Book(502, 10, 11))
    End Sub

    <Fact>
    Public Sub CopyValuesToCopiesEveryQueueValueAndMiddleInitialIsOptional()
        Dim target As New CommunicationQueue
        Dim source As New CommunicationQueue With {.ID = 5, .FamilyID = 8, .AppointmentID = Nothing, .AutoDialerCallOutcome = "Printed"}
        ' The target starts with an AppointmentID, so the null check below shows that a Nothing
        ' value is copied over it.
        target.AppointmentID = 3
        source.CopyValuesTo(target)
        Assert.Equal({5, 8}, {target.ID, target.FamilyID.Value})
        Assert.Null(target.AppointmentID)
        Assert.Equal("Printed", target.AutoDialerCallOutcome)

        ' The middle initial is the first letter of the middle name; without a middle name there
        ' is no trailing space.
        Assert.Equal("Jane Q", New ParentGuardianCareTaker With {.FirstName = "Jane", .MiddleName = "Quinn"}.FirstNameMiddleInitial)
        Assert.Equal("Jane", New ParentGuardianCareTaker With {.FirstName = "Jane"}.FirstNameMiddleInitial)
    End Sub

    <Fact>
    Public Sub SlotTemplateWithLinkedSlotsIsSavedAndListedOnlyAmongItsKind()
        Dim numberTemplateID = m_Client.SaveSlotTemplate(93, "Numbers", True)
        m_Client.SaveSlotTemplate(93, "Days", False)

        ' Both templates are saved at clinic 93, but only the number-based one is expected in the
        ' list.
        Assert.Equal({numberTemplateID}, m_Client.NumberTemplateIDs(93))
        Assert.Equal(1, m_Client.SlotTemplateSlotCount(numberTemplateID))
    End Sub

    <Fact>
    Public Sub FutureAppointmentsAreCancelledAndRescheduledInMassWithTheirReasons()
        Assert.Equal({"2 Clinic closed English"}, m_Client.CancelAndRescheduleInMass(LastName:="Moved43"))
    End Sub

End Class

''' <summary>The appointment calls of the tests, made in the client's domain.</summary>
Public Class AppointmentClient
    Inherits MarshalByRefObject

    ''' <summary>Saves a template with that many 9:00-10:00 slots; returns its ID, then the slots' IDs.</summary>
    Public Function SaveClinicHoursTemplate(ClinicID As Integer, Name As String, SlotCount As Integer, Optional ID As Integer = 0) As Integer()
        ' ID 0 creates a new template; a caller-supplied ID updates that template instead.
        Dim template As New ClinicHoursTemplate With {.ID = ID, .Name = Name, .Clinic = New Clinic With {.ID = ClinicID}}
        For i = 1 To SlotCount
            template.ClinicHoursTemplateTimeSlots.Add(New ClinicHoursTemplateTimeSlot With {.StartTime = TimeSpan.FromHours(9), .EndTime = TimeSpan.FromHours(10)})
        Next
        Dim slotIDs As New List(Of Integer)
        ' The save returns the template ID and fills slotIDs with the IDs of the saved slots.
        Dim templateID As Integer = template.AddOrUpdateClinicHoursTemplate(slotIDs)
        ' The template ID goes first so that callers read it at index 0.
        Return {templateID}.Concat(slotIDs).ToArray()
    End Function

    Public Function SlotCount(TemplateID As Integer) As Integer
        Return AppointmentModule.GetClinicHoursTemplateByID(TemplateID).LoadCurrentClinicHoursTemplateTimeSlots().Count
    End Function

    Public Function TemplateNameExists(Name As String, ClinicID As Integer) As Boolean
        Return AppointmentModule.CheckIfTemplateNameIsAlreadyExists(Name, AppointmentModule.TemplateType.ClinicHours, ClinicID)
    End Function

    ''' <summary>Checks in a walk-in appointment of the family on each date; returns their IDs.</summary>
    Public Function CheckInWalkIns(FamilyID As Integer, ParamArray Dates As Date()) As Integer()
        Dim appointments = Dates.Select(Function(d) New Appointment With {.FamilyID = FamilyID, .ScheduledDate = d}).ToList()
        Appointment.CheckInWalkInAppointments(appointments)
        ' The IDs are read back from the store for a 30-day window, not taken from the saved list.
        Return AppointmentModule.FindFutureFamilyAppointments(Date.Today, Date.Today.AddDays(30), New List(Of Integer) From {FamilyID}).Select(Function(a) a.ID).ToArray()
    End Function

    ''' <summary>Books staff member 4 at clinic 60 tomorrow from the hour to the hour; returns the IDs left unsaved.</summary>
    Public Function Book(ID As Integer, FromHour As Double, ToHour As Double) As Integer()
        ' Clinic, staff member and date are fixed, so successive calls compete for the same staff
        ' time.
        Dim appointment As New Appointment With {.ID = ID, .ClinicID = 60, .WICStaffID = 4, .ScheduledDate = Date.Today.AddDays(1),
            .ScheduledStartTime = TimeSpan.FromHours(FromHour), .ScheduledEndTime = TimeSpan.FromHours(ToHour)}
        Return AppointmentModule.AddOrUpdateAppointments(New List(Of Appointment) From {appointment}, True, True).ToArray()
    End Function

    Public Sub Cancel(AppointmentID As Integer)
        AppointmentModule.CancelAppointment(New List(Of Integer) From {AppointmentID}, 1, True)
    End Sub

    Public Function FutureAppointmentIDs(FamilyID As Integer) As Integer()
        Return AppointmentModule.FindFutureFamilyAppointments(Date.Today, Date.Today.AddDays(30), New List(Of Integer) From {FamilyID}).Select(Function(a) a.ID).ToArray()
    End Function

    ''' <summary>Saves a template with one 9:00-10:00 slot linked to an appointment type (links point back at their owners); returns its ID.</summary>
    Public Function SaveSlotTemplate(ClinicID As Integer, Name As String, IsNumberTemplate As Boolean) As Integer
        Dim template As New AppointmentSlotTemplate With {.Name = Name, .IsNumberTemplate = IsNumberTemplate, .Clinic = New Clinic With {.ID = ClinicID}}
        Dim slot As New AppointmentSlotTemplateTimeSlot With {.AppointmentSlotTemplate = template, .StartTime = TimeSpan.FromHours(9), .EndTime = TimeSpan.FromHours(10)}
        slot.AppointmentTypes = New List(Of AppointmentSlotTemplateTimeSlotAppointmentType) From {New AppointmentSlotTemplateTimeSlotAppointmentType With {.TimeSlot = slot, .AppointmentType = New AppointmentType With {.ID = 3}}}
        template.TimeSlots = New List(Of AppointmentSlotTemplateTimeSlot) From {slot}
        ' Fails in the client's domain if the save reports False; the template's ID is read after
        ' the save has set it.
        Assert.True(template.AddOrUpdateAppointmentSlotTemplate())
        Return template.ID
    End Function

    Public Function NumberTemplateIDs(ClinicID As Integer) As Integer()
        Return AppointmentModule.GetAllNumberBasedAppointmentTemplates(ClinicID).Select(Function(t) t.ID).ToArray()
    End Function

    Public Function SlotTemplateSlotCount(TemplateID As Integer) As Integer
        ' Single requires the template to hold exactly one slot; the count is of that slot's
        ' appointment types.
        Return AppointmentModule.GetAppointmentSlotTemplate(TemplateID).TimeSlots.Single().AppointmentTypes.Count
    End Function

    ''' <summary>
    ''' Two appointments of an intake family's woman, listed as the family's appointments page lists them; Cancel Future
    ''' Appointments takes the first and Reschedule Appointments In Mass moves the second two days on (OnRescheduleConfirm: status
    ''' 2), each with the first clinic reason offered (IsClinic and active). The family's future appointments wrapped by their
    ''' language: "status reason language" of each.
    ''' </summary>
    Public Function CancelAndRescheduleInMass(LastName As String) As String()
        Dim config = Configuration.Current
        Dim woman = Intake.NewWoman(1, "Cleo", LastName)
        Dim language = Family.GetFamily(woman.FamilyID).lkLanguageSpokenID
        ' Books days 3 and 4 from 10:00 to 10:30 in the family's language.
        AppointmentModule.AddOrUpdateAppointments({3, 4}.Select(Function(d) New Appointment With {.ClinicID = 1, .FamilyID = woman.FamilyID, .IndividualID = woman.ID, .ScheduledDate = Date.Today.AddDays(d),
            .ScheduledStartTime = TimeSpan.FromHours(10), .ScheduledEndTime = TimeSpan.FromHours(10.5), .LanguageSpokenID = language}).ToList(), True, True)
        ' The lambda re-queries on every call, so each use sees the store after the steps before
        ' it; sorting by date puts day 3 first.
        Dim listed = Function() AppointmentModule.FindFutureFamilyAppointments(Date.Today, Date.Today.AddDays(30), New List(Of Integer) From {woman.FamilyID}).OrderBy(Function(a) a.ScheduledDate).ToList()
        ' Cancels the day-3 appointment with the first active clinic cancel reason.
        AppointmentModule.CancelAppointment(New List(Of Integer) From {listed()(0).ID}, config.AppointmentCancelReasons.First(Function(r) r.IsClinic AndAlso r.IsActive).ID, True)
        ' Single checks that exactly one appointment remains listed after the cancel.
        Dim moved = listed().Single()
        ' Day 4 plus 2 moves it to day 6, still inside the 30-day window.
        moved.ScheduledDate = moved.ScheduledDate.AddDays(2)
        moved.AppointmentStatusID = 2
        moved.AppointmentRescheduleReasonID = config.AppointmentRescheduleReasons.First(Function(r) r.IsClinic AndAlso r.IsActive).ID
        ' An empty result means the rescheduled appointment was saved.
        Assert.Empty(AppointmentModule.AddOrUpdateAppointments(New List(Of Appointment) From {moved}, True, True))
        ' Single throws unless each listed appointment has exactly one matching reschedule reason
        ' and one matching language.
        Return listed().Select(Function(a) a.AppointmentStatusID & " " & config.AppointmentRescheduleReasons.Single(Function(r) r.ID = a.AppointmentRescheduleReasonID).Name & " " &
            config.LanguagesSpoken.Where(Function(l) l.ID = a.LanguageSpokenID).Single().Name).ToArray()
    End Function

End Class
