<Collection("DataServices")>
Public Class CalendarsAreaTests

    Private ReadOnly m_Client As CalendarsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of CalendarsClient)()
    End Sub

    <Fact>
    Public Sub DefaultAppointmentDataHoldsTheClinicsAppointmentsOneDayEach()
        Dim days = m_Client.DefaultAppointmentDayCounts(700)

        Assert.Equal({2, 1}, days)
    End Sub

    <Fact>
    Public Sub MandatoryTrainingStaysOutstandingUntilATrainingEventCompletesIt()
        Dim outstanding = m_Client.RegisterVendorWithViolation(31, 4001)
        Assert.Single(outstanding)

        m_Client.CompleteTraining(outstanding(0), 4001)

        Assert.Empty(m_Client.OutstandingViolationIDs(4001))
    End Sub

    <Fact>
    Public Sub WICStaffLookupFindsOnlyWICStaffUsersByUserName()
        Assert.Equal({"lkwstaff1"}, m_Client.LookupWICStaffUserNames("LKW"))
    End Sub

    <Fact>
    Public Sub StaffAvailableForAStaffEventAreTheActiveStaffOfTheSearchedClinic()
        Assert.Equal({"Quillfeather"}, m_Client.AvailableStaffLastNames(702, "Quill"))
    End Sub

    <Fact>
    Public Sub AvailabilitySearchFindsTheDaysWithAFreeSlotOfTheSearchedAppointmentType()
        Dim offsets = m_Client.AvailableDayOffsets(710, 5)

        Assert.Equal({3}, offsets)
    End Sub

    <Fact>
    Public Sub SavedStaffTrainingEventIsFoundByTheTrainingCalendar()
        Assert.Equal({"CPR refresher"}, m_Client.SaveAndFindStaffTraining(711, 4, "CPR refresher"))
    End Sub

    <Fact>
    Public Sub VendorTrainingScheduleListsOnlyTheVendorsFutureRegisteredEvents()
        Assert.Equal({"Upcoming vendor training"}, m_Client.VendorScheduleTitles(4101))
    End Sub

    <Fact>
    Public Sub TrainingComplianceCountsDaysToTheAnnualTrainingAndDaysMandatoryTrainingIsOwed()
        Dim compliance = m_Client.Compliance(7301)

        Assert.False(compliance.Item1)
        Assert.Equal(CType((Date.Today.AddDays(-100).AddYears(1) - Date.Today).Days, Integer?), compliance.Item2)
        Assert.Equal(CType(20, Integer?), compliance.Item3)
    End Sub

    <Fact>
    Public Sub MasterCalendarSlotsForSelectedDatesHoldEachDatesSavedSlotsOfTheClinic()
        Assert.Equal({"1:09:00:00", "2:", "3:10:00:00"}, m_Client.SlotStartsOnDates(712))
    End Sub

    <Fact>
    Public Sub ClinicMasterCalendarPanelOpensAndBooksAnIntakeFamilyInItsLanguage()
        Assert.Equal("1|English|English", m_Client.OpenPanelAndBook(ClinicID:=1, LastName:="Booked43"))
    End Sub

End Class

''' <summary>The calendar and training calls of the tests, made in the client's domain.</summary>
Public Class CalendarsClient
    Inherits MarshalByRefObject

    ''' <summary>Books two appointments at the clinic in 3 days, one in 4 days, one elsewhere; returns the appointment count of each default-data day.</summary>
    Public Function DefaultAppointmentDayCounts(ClinicID As Integer) As Integer()
        Dim first As Date = Date.Today.AddDays(3)
        Dim appointments As New List(Of Appointment) From {
            New Appointment With {.ClinicID = ClinicID, .ScheduledDate = first, .ScheduledStartTime = TimeSpan.FromHours(9), .ScheduledEndTime = TimeSpan.FromHours(10)},
            New Appointment With {.ClinicID = ClinicID, .ScheduledDate = first, .ScheduledStartTime = TimeSpan.FromHours(11), .ScheduledEndTime = TimeSpan.FromHours(12)},
            New Appointment With {.ClinicID = ClinicID, .ScheduledDate = first.AddDays(1), .ScheduledStartTime = TimeSpan.FromHours(9), .ScheduledEndTime = TimeSpan.FromHours(10)},
            New Appointment With {.ClinicID = ClinicID + 1, .ScheduledDate = first, .ScheduledStartTime = TimeSpan.FromHours(9), .ScheduledEndTime = TimeSpan.FromHours(10)}}
        AppointmentModule.AddOrUpdateAppointments(appointments, True, True)
        Dim criteria As New AppointmentSearchCriteriaBase With {.ClinicID = ClinicID, .StartDate = first, .EndDate = first.AddDays(5)}
        Return AppointmentModule.GetDefaultAppointmentData(criteria).Select(Function(d) d.Appointments.Count).ToArray()
    End Function

    ''' <summary>Gives the vendor a violation calling for mandatory training and registers it for the event; returns the outstanding violations' IDs.</summary>
    Public Function RegisterVendorWithViolation(VendorID As Integer, StaffEventID As Integer) As Integer()
        Dim violation As New Violation With {.ShortDescription = "Training owed", .Description = "Training owed", .IsActive = True,
            .ViolationPenalties = New List(Of ViolationPenalty) From {New ViolationPenalty With {.Occurrence = 1, .MandatoryTraining = True}}}
        violation.Save()
        Dim vendorViolation As New VendorViolation With {.VendorID = VendorID, .ViolationID = violation.ID, .IsAssessed = True, .[Date] = Date.Today}
        vendorViolation.Save()
        VendorTrainingEventHistory.AddOrUpdateVendorTrainingEventHistory(New VendorTrainingEventHistory With {.VendorID = VendorID, .StaffEventID = StaffEventID, .Registered = True})
        Return OutstandingViolationIDs(StaffEventID)
    End Function

    Public Function OutstandingViolationIDs(StaffEventID As Integer) As Integer()
        Return VendorViolation.GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID).Select(Function(v) v.VendorViolationID).ToArray()
    End Function

    ''' <summary>Ties the vendor violation to the training event, as the completion popup does on OK.</summary>
    Public Sub CompleteTraining(VendorViolationID As Integer, StaffEventID As Integer)
        Dim found As VendorViolation = VendorViolation.GetVendorViolation(VendorViolationID)
        found.StaffEventID = StaffEventID
        found.Save()
    End Sub

    ''' <summary>Saves a WIC staff user and a vendor user whose user names start with the prefix; returns the user names the WIC staff lookup finds.</summary>
    Public Function LookupWICStaffUserNames(Prefix As String) As String()
        Dim security = DataServicesFactory.GetSecurityDataservice()
        security.SaveAppUser(New AppUser With {.UserName = Prefix.ToLower() & "staff1", .AppUserTypeID = 2, .IsActive = True})
        security.SaveAppUser(New AppUser With {.UserName = Prefix.ToLower() & "vendor1", .AppUserTypeID = 3, .IsActive = True})
        Return Family.LookupWICStaff(Prefix, Nothing, Nothing).Select(Function(u) u.UserName).ToArray()
    End Function

    ''' <summary>Makes an active and an inactive user staff of the clinic and an active one staff of the next clinic; returns the last names a staff event search finds.</summary>
    Public Function AvailableStaffLastNames(ClinicID As Integer, LastNameStart As String) As String()
        Dim clinic As New Clinic With {.ID = ClinicID}
        clinic.AddOrUpdateWICStaff(New AppUser With {.IsActive = True, .Person = New Person With {.ID = 9101, .FirstName = "Ada", .LastName = "Quillfeather"}})
        Dim sameClinic As New Clinic With {.ID = ClinicID}
        sameClinic.AddOrUpdateWICStaff(New AppUser With {.IsActive = False, .Person = New Person With {.ID = 9102, .FirstName = "Bo", .LastName = "Quillon"}})
        Dim otherClinic As New Clinic With {.ID = ClinicID + 1}
        otherClinic.AddOrUpdateWICStaff(New AppUser With {.IsActive = True, .Person = New Person With {.ID = 9103, .FirstName = "Cy", .LastName = "Quillby"}})
        Dim criteria As New StaffEventWICStaffSearchCriteria With {.LocationContext = LocationContext.Clinic, .ClinicIDs = New List(Of Integer) From {ClinicID},
            .LocalAgencyIDs = New List(Of Integer), .StaffLastName = LastNameStart}
        Return AppointmentModule.GetAvailableWICStaffForStaffEvent(criteria).Select(Function(r) r.WICStaff.LastName).ToArray()
    End Function

    ''' <summary>
    ''' Saves slots at the clinic: a free one of the type in 3 days, a fully booked one of it in 4, a free
    ''' one of another type in 5; returns the days (as offsets from today) an availability search for the type finds.
    ''' </summary>
    Public Function AvailableDayOffsets(ClinicID As Integer, AppointmentTypeID As Integer) As Integer()
        Dim save = Sub(Offset As Integer, TypeID As Integer, Bits As Byte())
                       AppointmentModule.AddOrUpdateMasterCalendarSlot(
                           New MasterCalendarSlot With {.StartTime = TimeSpan.FromHours(9), .EndTime = TimeSpan.FromHours(9.5), .AvailabilityBits = Bits,
                                                        .AppointmentTypes = New List(Of MasterCalendarSlotAppointmentType) From {New MasterCalendarSlotAppointmentType With {.AppointmentTypeID = TypeID}}},
                           New MasterCalendarDay With {.ClinicID = ClinicID, .ScheduledDate = Date.Today.AddDays(Offset)})
                   End Sub
        save(3, AppointmentTypeID, New Byte() {1, 0})
        save(4, AppointmentTypeID, New Byte() {1, 1})
        save(5, AppointmentTypeID + 1, New Byte() {0, 0})
        Dim criteria As New AppointmentAvailabilitySearchCriteria With {.ClinicID = ClinicID, .StartDate = Date.Today, .EndDate = Date.Today.AddDays(10),
            .AppointmentTypeSearchFilters = New List(Of AppointmentTypeSearchFilter) From {New AppointmentTypeSearchFilter With {.AppointmentTypeID = AppointmentTypeID}}}
        Return AppointmentModule.SearchAppointmentsForAvailability(criteria).Select(Function(d) (d.ScheduledDate.Date - Date.Today).Days).ToArray()
    End Function

    ''' <summary>Saves a staff training event at the clinic; returns the titles the staff training calendar finds there this week.</summary>
    Public Function SaveAndFindStaffTraining(ClinicID As Integer, StaffTrainingTypeID As Integer, Title As String) As String()
        AppointmentModule.AddOrUpdateStaffEvent(New StaffEvent With {.Title = Title, .ClinicID = ClinicID, .StaffTrainingTypeID = StaffTrainingTypeID,
            .ScheduledDate = Date.Today.AddDays(2), .ScheduledStartTime = TimeSpan.FromHours(8), .ScheduledEndTime = TimeSpan.FromHours(9)})
        Dim criteria As New ScheduledStaffTrainingEventSearchCriteria With {.ClinicIDs = New List(Of Integer) From {ClinicID}, .StartDate = Date.Today, .EndDate = Date.Today.AddDays(7)}
        Return AppointmentModule.StaffTrainingAppointmentSearch(criteria).Select(Function(e) e.Title).ToArray()
    End Function

    ''' <summary>Registers the vendor for a future and a past training and another vendor for a third; returns the vendor's schedule titles.</summary>
    Public Function VendorScheduleTitles(VendorID As Integer) As String()
        Dim saveEvent = Function(Title As String, Offset As Integer) AppointmentModule.AddOrUpdateStaffEvent(New StaffEvent With {.Title = Title, .ctTrainingEventTypeID = 1,
            .ScheduledDate = Date.Today.AddDays(Offset), .ScheduledStartTime = TimeSpan.FromHours(10), .ScheduledEndTime = TimeSpan.FromHours(12)})
        Dim register = Sub(Vendor As Integer, EventID As Integer) VendorTrainingEventHistory.AddOrUpdateVendorTrainingEventHistory(
            New VendorTrainingEventHistory With {.VendorID = Vendor, .StaffEventID = EventID, .Registered = True})
        register(VendorID, saveEvent("Upcoming vendor training", 6))
        register(VendorID, saveEvent("Past vendor training", -6))
        register(VendorID + 1, saveEvent("Other vendor's training", 8))
        Return StaffEvent.GetFutureVendorTrainingEventsByVendorID(VendorID).Select(Function(e) e.Title).ToArray()
    End Function

    ''' <summary>
    ''' Saves a vendor of the local agency that attended a training 100 days ago and has owed mandatory
    ''' training for 20 days; returns its row of the agency's compliance search (never attended, annual days due, mandatory days owed).
    ''' </summary>
    Public Function Compliance(LocalAgencyID As Integer) As Tuple(Of Boolean, Integer?, Integer?)
        Dim vendorID = DataServicesFactory.GetVendorDataservice().SaveVendor(New Vendor With {.Name = "Corner Grocer", .LocalAgencyID = LocalAgencyID}, Nothing).ID
        Dim pastEventID = AppointmentModule.AddOrUpdateStaffEvent(New StaffEvent With {.Title = "Annual training", .ctTrainingEventTypeID = 1,
            .ScheduledDate = Date.Today.AddDays(-100), .ScheduledStartTime = TimeSpan.FromHours(10), .ScheduledEndTime = TimeSpan.FromHours(12)})
        VendorTrainingEventHistory.AddOrUpdateVendorTrainingEventHistory(New VendorTrainingEventHistory With {.VendorID = vendorID, .StaffEventID = pastEventID, .Registered = True, .Attended = True})
        Dim violation As New Violation With {.ShortDescription = "Training owed", .Description = "Training owed", .IsActive = True,
            .ViolationPenalties = New List(Of ViolationPenalty) From {New ViolationPenalty With {.Occurrence = 1, .MandatoryTraining = True}}}
        violation.Save()
        Dim owed As New VendorViolation With {.VendorID = vendorID, .ViolationID = violation.ID, .IsAssessed = True, .[Date] = Date.Today.AddDays(-20)}
        owed.Save()
        Dim row = VendorTrainingComplianceSearchResult.VendorTrainingComplianceSearch(New List(Of Integer) From {LocalAgencyID}).Single(Function(r) r.VendorID = vendorID)
        Return Tuple.Create(row.HasNeverAttended, row.AnnualDaysDue, row.MandatoryDaysDue)
    End Function

    ''' <summary>Saves slots on days 1 and 3 at the clinic and one on day 2 elsewhere; returns "offset:starts" for days 1 to 3.</summary>
    Public Function SlotStartsOnDates(ClinicID As Integer) As String()
        Dim save = Sub(Clinic As Integer, Offset As Integer, Hour As Integer) AppointmentModule.AddOrUpdateMasterCalendarSlot(
            New MasterCalendarSlot With {.StartTime = TimeSpan.FromHours(Hour), .EndTime = TimeSpan.FromHours(Hour + 1)},
            New MasterCalendarDay With {.ClinicID = Clinic, .ScheduledDate = Date.Today.AddDays(Offset)})
        save(ClinicID, 1, 9)
        save(ClinicID + 1, 2, 9)
        save(ClinicID, 3, 10)
        Dim dates As New List(Of Date) From {Date.Today.AddDays(1), Date.Today.AddDays(2), Date.Today.AddDays(3)}
        Return MasterCalendarSlot.GetMasterCalendarSlotsForSelectedDates(ClinicID, dates).
            Select(Function(d) (d.Item1 - Date.Today).Days & ":" & String.Join(",", d.Item2.Select(Function(x) x.StartTime.ToString()))).ToArray()
    End Function

    ''' <summary>
    ''' The Clinic Master Calendar's search and booking panel opening at the clinic (AppointmentAvailabilitySearch.Initialize: the
    ''' first time preference, the clinic's language among the languages), then a time booked for an intake family's woman in her
    ''' family's language (as the calendar's appointment takes it), read back by its language as the family's appointments wrap it:
    ''' "preference|panel language|booked language".
    ''' </summary>
    Public Function OpenPanelAndBook(ClinicID As Integer, LastName As String) As String
        Dim languages = Configuration.Current.LanguagesSpoken
        Dim preference = AppointmentModule.GetListOfTimePreference().First()
        Dim language = languages.Where(Function(l) l.ID = Clinic.GetClinic(ClinicID).Configuration.lkLanguageSpokenID).Single()
        Dim woman = Intake.NewWoman(ClinicID, "Bea", LastName)
        Dim appointment As New Appointment With {.ClinicID = ClinicID, .FamilyID = woman.FamilyID, .IndividualID = woman.ID, .ScheduledDate = Date.Today.AddDays(6),
            .ScheduledStartTime = TimeSpan.FromHours(9), .ScheduledEndTime = TimeSpan.FromHours(9.5), .LanguageSpokenID = Family.GetFamily(woman.FamilyID).lkLanguageSpokenID}
        Assert.Empty(AppointmentModule.AddOrUpdateAppointments(New List(Of Appointment) From {appointment}, True, True))
        Dim booked = AppointmentModule.FindFutureFamilyAppointments(Date.Today, Date.Today.AddDays(30), New List(Of Integer) From {woman.FamilyID}).Single()
        Return preference.ID & "|" & language.Name & "|" & languages.Where(Function(l) l.ID = booked.LanguageSpokenID).Single().Name
    End Function

End Class


