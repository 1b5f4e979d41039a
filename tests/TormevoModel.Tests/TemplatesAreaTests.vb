''' <summary>
''' Exercises the appointment-template area and nearby screens: template application, lists and name
''' checks, food instrument detail replacement, calendar export, next possible appointments, vendor
''' templates, the wait list tree, template import, mass rescheduling and wait-list removal. Each
''' test drives a TemplatesClient and mostly uses clinic, family or individual IDs of its own, so
''' filtered reads see only its rows. Some flows need an order: a slot template is saved, then
''' applied to a day, before appointments can move onto it. SetNextPossibleAppointmentOffsets
''' changes the shared system configuration.
''' </summary>
<Collection("DataServices")>
Public Class TemplatesAreaTests

    ''' <summary>
    ''' Created by the fixture; its calls run in the client's domain.
    ''' </summary>
    Private ReadOnly m_Client As TemplatesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of TemplatesClient)()
    End Sub

    <Fact>
    Public Sub ApplyingATemplateIsRefusedOnBookedDaysAndKeptInTheClinicsHistory()
        ' ConflictingDates books an appointment on the first of these days, and the second stays
        ' free.
        Dim booked As New Date(2031, 3, 4)
        Dim free As New Date(2031, 3, 5)

        ' Of the two dates only the booked one clashes, so the template is then applied to the
        ' free day alone.
        Assert.Equal({booked}, m_Client.ConflictingDates(71, booked, {booked, free}))
        Dim appliedID = m_Client.Apply(71, "Mornings", {free})

        ' The history entry carries the ID that Apply returned, the template name and the applied
        ' date. Clinic 72 has none, as the history is read per clinic.
        Assert.Equal({appliedID.ToString() & ":Mornings:" & free.ToShortDateString()}, m_Client.History(71))
        Assert.Empty(m_Client.History(72))
    End Sub

    <Fact>
    Public Sub TemplateListsKeepTheClinicsTemplatesOfThatKindAndDurationAndDropDisabledOnesWhenActiveOnly()
        ' Five templates, each differing from Day A in one respect: enabled flag, duration type,
        ' number-based flag or clinic.
        Dim dayEnabled = m_Client.SaveSlotTemplate(73, "Day A", True, 1, True)
        Dim dayDisabled = m_Client.SaveSlotTemplate(73, "Day B", True, 1, False)
        m_Client.SaveSlotTemplate(73, "Week A", True, 2, True)
        m_Client.SaveSlotTemplate(73, "Resource A", False, 1, True)
        m_Client.SaveSlotTemplate(74, "Other clinic", True, 1, True)

        ' With active only, the disabled Day B, the duration-2 Week A, the resource-based template
        ' and clinic 74's template all fall away, leaving Day A.
        Assert.Equal({dayEnabled}, m_Client.NumberBasedList(73, 1, True))
        ' Without the active-only flag the disabled Day B comes back; NumberBasedList sorts by ID.
        Assert.Equal({dayEnabled, dayDisabled}, m_Client.NumberBasedList(73, 1, False))
    End Sub

    <Fact>
    Public Sub ReplacingFoodInstrumentDetailsTakesTheNewDetailsUnlessTheStoredOnesChangedMeanwhile()
        Dim instrumentID = m_Client.SaveFoodInstrument(880, {101, 102})

        ' The original list matches what is stored, so no concurrent change is reported and 103
        ' replaces both details.
        Assert.False(m_Client.ReplaceDetails(instrumentID, {101, 102}, {103}))
        Assert.Equal({103}, m_Client.StoredDetails(880))
        ' Now the caller's original (101, 102) no longer matches the stored 103, so a concurrent
        ' change is reported and the stored details stay 103, not 104.
        Assert.True(m_Client.ReplaceDetails(instrumentID, {101, 102}, {104}))
        Assert.Equal({103}, m_Client.StoredDetails(880))
    End Sub

    <Fact>
    Public Sub AppointmentsExportGivesTheClinicsKeptAppointmentsInTheRangeAsCalendarEvents()
        ' Of these four only the first counts for the export. The second is cancelled, the third
        ' belongs to clinic 82, and the fourth falls in June, outside May's range.
        m_Client.SaveAppointment(81, 810, 8101, 1, New Date(2032, 5, 3), 9, False)
        m_Client.SaveAppointment(81, 810, 8102, 1, New Date(2032, 5, 4), 10, True)
        m_Client.SaveAppointment(82, 820, 8201, 1, New Date(2032, 5, 3), 11, False)
        m_Client.SaveAppointment(81, 810, 8101, 1, New Date(2032, 6, 3), 12, False)

        Dim events = m_Client.ExportedEvents(81, New Date(2032, 5, 1), New Date(2032, 5, 31))

        Assert.Single(events)
        Assert.Contains("BEGIN:VCALENDAR", events(0))
        Assert.Contains("DTSTART:20320503T090000", events(0))
    End Sub

    <Fact>
    Public Sub NextPossibleAppointmentsFollowTheLastKeptAppointmentOfMembersWithoutAScheduledOne()
        ' Next possible appointments start 20 days and end 40 days after the last kept
        ' appointment.
        m_Client.SetNextPossibleAppointmentOffsets(20, 40)
        m_Client.SaveAppointment(83, 830, 8301, 7, New Date(2020, 1, 10), 9, False)
        m_Client.SaveAppointment(83, 830, 8302, 7, New Date(2020, 1, 10), 10, False)
        ' Member 8302 also has an appointment 5 days ahead, which keeps that member out of the
        ' result; only 8301 lacks a scheduled one.
        m_Client.SaveAppointment(83, 830, 8302, 7, Date.Today.AddDays(5), 10, False)

        ' Worked: 10 Jan 2020 plus 20 days is 30 Jan, and plus 40 days is 19 Feb, with appointment
        ' type 7.
        Assert.Equal({"8301:" & New Date(2020, 1, 30).ToShortDateString() & ":" & New Date(2020, 2, 19).ToShortDateString() & ":7"}, m_Client.NextPossibleAppointments(830))
    End Sub

    <Fact>
    Public Sub VendorCommunicationTemplatesAreSavedAndStampedAsModified()
        Dim id = m_Client.SaveVendorTemplate("Renewal letter 84")

        Assert.True(id > 0)
        ' The saved template reads back by its name with the ID the save returned and today's date
        ' as its last modification.
        Assert.Equal(id & ":" & Date.Today.ToShortDateString(), m_Client.VendorTemplateByName("Renewal letter 84"))
    End Sub

    <Fact>
    Public Sub WaitListTreeFollowsTheSettingsPrioritiesAndCountsTheCallListOfTheLocation()
        ' Levels follow the setting's priorities (Age 1, WIC Category 2, High Risk 3), and clinic
        ' 8501 has no call-list entries counted, so every count is 0.
        Assert.Equal({"Age:0", "WIC Category:0", "High Risk:0"}, m_Client.WaitListTree(8501))
    End Sub

    <Fact>
    Public Sub ImportingTemplatesCopiesThemToTheDestinationClinicAndKeepsTheImport()
        m_Client.SaveClinicHoursTemplate(86, "Imported hours 86")

        ' Copies clinic 86's hours templates to clinic 87; the returned ID is the last copy's.
        Dim copyID = m_Client.ImportClinicHoursTemplates(86, 87)

        Assert.Equal({"Imported hours 86"}, m_Client.ClinicHoursTemplateNames(87))
        ' The import is kept in the destination clinic's history as "86>87:" followed by the
        ' copy's ID.
        Assert.Equal({"86>87:" & copyID}, m_Client.ImportHistory(87))
    End Sub

    <Fact>
    Public Sub ReschedulingInMassFindsTheFirstFreeTimesInTheAppliedSlotTemplates()
        ' One slot from 9 to 11 for appointment type 5 at clinic 89, which is then applied to 1
        ' Feb 2034.
        Dim templateID = m_Client.SaveSlotTemplateWithSlot(89, 5, 9, 11)
        m_Client.ApplySlotTemplate(89, templateID, New Date(2034, 2, 1))
        ' Two one-hour appointments of family 890 on 31 Jan, at 9 and 10, to be moved in mass.
        Dim first = m_Client.SaveAppointmentGetID(89, 890, 8901, 5, New Date(2034, 1, 31), 9)
        Dim second = m_Client.SaveAppointmentGetID(89, 890, 8902, 5, New Date(2034, 1, 31), 10)

        ' Both move to the first free times of 1 Feb within the applied slot, 9:00 and 10:00. One
        ' notice goes to family 890, listing 2 participants.
        Assert.Equal({first & ">" & New Date(2034, 2, 1).ToShortDateString() & " 09:00:00", second & ">" & New Date(2034, 2, 1).ToShortDateString() & " 10:00:00", "890:2"},
                     m_Client.RescheduleInMass(89, New Date(2034, 1, 31), {first, second}))
    End Sub


    <Fact>
    Public Sub TemplateNameCheckReadsTheClinicsNumberAndResourceBasedTemplates()
        ' Expected: the saved "Morning Clinic" is found under a lower-case name among number-based
        ' templates but not among resource-based ones, and "evening clinic" is not taken.
        Assert.Equal({True, False, False}, m_Client.TemplateNameTaken(62040))
    End Sub

    <Fact>
    Public Sub ApplyingASlotTemplatePutsItsSlotsOnTheCalendarForTheAvailabilitySearch()
        ' One slot found 3 days from today, from 9 to 11, in TimeSpan's hh:mm:ss form.
        Assert.Equal({"3 09:00:00-11:00:00"}, m_Client.AppliedSlots(62041, 17))
    End Sub
    <Fact>
    Public Sub ApplicantRemovedFromTheWaitListIsListedAsRemovedWithTheReason()
        ' Relies on clinic 1 having exactly one waiting entry for Maria Lopez and on "No longer
        ' interested" being the first active removal reason.
        Assert.Equal("0|Maria Lopez No longer interested", m_Client.RemoveFromWaitList(ClinicID:=1, Name:="Maria Lopez"))
    End Sub

End Class

''' <summary>
''' Carries the template-area calls of TemplatesAreaTests into the client's domain. Each method
''' either saves through the model or reads back a plain string, number or array for the tests to
''' compare.
''' </summary>
Public Class TemplatesClient
    Inherits MarshalByRefObject

    ''' <summary>Books an appointment at the clinic on Booked, then asks which of the dates clash with applying a template.</summary>
    Public Function ConflictingDates(ClinicID As Integer, Booked As Date, Dates As Date()) As Date()
        AppointmentModule.AddOrUpdateAppointments(New List(Of Appointment) From {New Appointment With {.ClinicID = ClinicID, .ScheduledDate = Booked, .ScheduledStartTime = TimeSpan.FromHours(9), .ScheduledEndTime = TimeSpan.FromHours(10)}}, False, False)
        ' The check spans from the earliest to the latest date and also gets the dates themselves;
        ' only days flagged HasConflicts are returned.
        Return MasterCalendarDay.CheckIfWeCanApplyTemplateOnSelectedDates(ClinicID, AppointmentModule.TemplateType.NumberBased, AppointmentModule.AppointmentTemplateDurationType.Day, 1, Dates.Min(), Dates.Max(), Dates.ToList(), False).
            Where(Function(c) c.HasConflicts).Select(Function(c) c.CalendarDate).ToArray()
    End Function

    Public Function Apply(ClinicID As Integer, TemplateName As String, Dates As Date()) As Integer
        ' Returns the ID of the stored application, which History shows first.
        Return MasterCalendarDay.ApplyTemplateOnSelectedDates(New TemplateApplied With {.ClinicID = ClinicID, .TemplateTypeID = 2, .TemplateID = 1, .AppointmentTemplateDurationTypeID = 1,
                                                             .AppliedTemplateName = TemplateName, .FromDate = Dates.Min(), .ToDate = Dates.Max(),
                                                             .TemplateAppliedDates = Dates.Select(Function(d) New TemplateAppliedDate With {.AppliedDate = d}).ToList()})
    End Function

    ''' <summary>The clinic's apply history as "ID:name:dates".</summary>
    Public Function History(ClinicID As Integer) As String()
        ' Dates use ToShortDateString, as the test's expected text does, so they match under any
        ' culture.
        Return MasterCalendarDay.GetTemplateApplieds(ClinicID).Select(Function(t) t.ID.ToString() & ":" & t.AppliedTemplateName & ":" & String.Join(",", t.TemplateAppliedDates.Select(Function(d) d.AppliedDate.ToShortDateString()))).ToArray()
    End Function

    Public Function SaveSlotTemplate(ClinicID As Integer, Name As String, IsNumberTemplate As Boolean, DurationTypeID As Integer, IsEnabled As Boolean) As Integer
        Dim template As New AppointmentSlotTemplate With {.Clinic = New Clinic With {.ID = ClinicID}, .Name = Name, .IsNumberTemplate = IsNumberTemplate,
                                                          .AppointmentTemplateDurationTypeID = DurationTypeID, .IsEnabled = IsEnabled}
        ' The method returns template.ID as it stands after the save; the tests use it as the
        ' stored template's ID.
        template.AddOrUpdateAppointmentSlotTemplate()
        Return template.ID
    End Function

    Public Function NumberBasedList(ClinicID As Integer, DurationTypeID As Integer, IsActiveOnly As Boolean) As Integer()
        ' Sorted by ID so the comparison does not depend on the order in which the list comes
        ' back.
        Return AppointmentModule.GetNumberBasedAppointmentTemplateList(ClinicID, DurationTypeID, IsActiveOnly).Select(Function(t) t.ID).OrderBy(Function(i) i).ToArray()
    End Function

    Public Function SaveFoodInstrument(FamilyID As Integer, SubcategoryIDs As Integer()) As Integer
        ' January 2033 is also the window StoredDetails searches, so the two must stay the same.
        Dim instrument As New FoodInstrument With {.FamilyID = FamilyID, .FirstUseDate = New Date(2033, 1, 1), .LastUseDate = New Date(2033, 1, 31),
                                                   .FoodInstrumentDetails = SubcategoryIDs.Select(Function(i) New FoodInstrumentDetail With {.FoodSubcategoryID = i, .Quantity = 1}).ToList()}
        instrument.Save(0)
        Return instrument.ID
    End Function

    ''' <summary>Replaces the details read as Original with NewDetails; True when a concurrent change was reported.</summary>
    Public Function ReplaceDetails(FoodInstrumentID As Integer, Original As Integer(), NewDetails As Integer()) As Boolean
        ' Both lists are built with quantity 1, as SaveFoodInstrument stores them, so Original can
        ' match the stored details.
        Dim result = FoodInstrument.ReplaceFoodInstrumentDetails(FoodInstrumentID,
                                                                 Original.Select(Function(i) New FoodInstrumentDetail With {.FoodSubcategoryID = i, .Quantity = 1}).ToList(),
                                                                 NewDetails.Select(Function(i) New FoodInstrumentDetail With {.FoodSubcategoryID = i, .Quantity = 1}).ToList())
        ' Only the concurrency flag is returned; the stored outcome is checked through
        ' StoredDetails.
        Return result.ConcurrentOperationDetected
    End Function

    ''' <summary>The food subcategories of the family's stored instrument.</summary>
    Public Function StoredDetails(FamilyID As Integer) As Integer()
        Dim instrument = DataServicesFactory.GetFoodDataService().GetMostRecentFIbyFamilyID(FamilyID, New Date(2033, 1, 1), New Date(2033, 1, 31))
        Return instrument.FoodInstrumentDetails.Select(Function(d) d.FoodSubcategoryID).ToArray()
    End Function

    Public Sub SaveAppointment(ClinicID As Integer, FamilyID As Integer, IndividualID As Integer, AppointmentTypeID As Integer, Day As Date, Hour As Integer, IsCancelled As Boolean)
        ' Each appointment lasts one hour from Hour, and StartDate is set to the same day as
        ' ScheduledDate.
        AppointmentModule.AddOrUpdateAppointments(New List(Of Appointment) From {New Appointment With {.ClinicID = ClinicID, .FamilyID = FamilyID, .IndividualID = IndividualID, .AppointmentTypeID = AppointmentTypeID,
                                                  .ScheduledDate = Day, .StartDate = Day, .ScheduledStartTime = TimeSpan.FromHours(Hour), .ScheduledEndTime = TimeSpan.FromHours(Hour + 1), .IsCancelled = IsCancelled}}, False, False)
    End Sub

    Public Function ExportedEvents(ClinicID As Integer, StartDate As Date, EndDate As Date) As String()
        ' Each appointment found for the clinic in the range becomes one calendar event, rendered
        ' to text.
        Return AppointmentICSExport.GetAppointmentsForExport(1, ClinicID, Nothing, StartDate, EndDate).Select(Function(e) AppointmentICSExport.GetCalanderEvent(e).EmitText()).ToArray()
    End Function

    Public Sub SetNextPossibleAppointmentOffsets(StartOffset As Integer, EndOffset As Integer)
        ' Changes the current configuration and saves it, so the new offsets outlive this call.
        Dim configuration = SystemConfiguration.Current
        configuration.NextPossibleAppointmentStartDateOffset = StartOffset
        configuration.NextPossibleAppointmentEndDateOffset = EndOffset
        configuration.Save()
    End Sub

    ''' <summary>The family's next possible appointments as "individual:first:last:type".</summary>
    Public Function NextPossibleAppointments(FamilyID As Integer) As String()
        Return New Family With {.ID = FamilyID}.GetNextPossibleAppointmentsForIndividuals(Nothing).
            Select(Function(t) t.Item1 & ":" & t.Item2.ToShortDateString() & ":" & t.Item3.ToShortDateString() & ":" & t.Item4).ToArray()
    End Function

    Public Function SaveVendorTemplate(Name As String) As Integer
        ' Location is the name with .docx appended; the test checks that the returned ID is
        ' positive.
        Return VendorCommunication.AddOrUpdateVendorCommunicationTemplate(New VendorCommunicationTemplate With {.Name = Name, .Location = Name & ".docx", .IsActive = True, .PrintOnly = False})
    End Function

    ''' <summary>The template of that name as "ID:last modified day".</summary>
    Public Function VendorTemplateByName(Name As String) As String
        Dim template = VendorCommunication.GetCommunicationTemplateByName(Name)
        Return template.ID & ":" & template.LastModifiedDate.ToShortDateString()
    End Function

    ''' <summary>The tree of a setting with age first, then WIC category, then high risk, as "level:count" from the top.</summary>
    Public Function WaitListTree(ClinicID As Integer) As String()
        ' The priorities, not the order of the properties, set the tree's levels: Age 1 at the
        ' top, then WIC Category 2, then High Risk 3.
        Dim setting As New WaitListCriteriaSetting With {.WICCategoryActive = True, .WICCategoryPriority = 2, .HighRiskActive = True, .HighRiskPriority = 3, .AgeActive = True, .AgePriority = 1}
        Dim criteria As New WaitOrCallListCriteria(New WaitListCriteria With {.ClinicID = ClinicID, .WICCategoryID = WICCategoryID.Infant, .HighRisk = True, .AgeInYear = 1})
        ' The tree is built first; counting then fills ParticipationCount on its nodes for the
        ' same criteria and setting.
        Dim roots = WaitListCriteriaNode.CreateWaitListTree(criteria, setting)
        WaitListCriteriaNode.CalculateParticipationCount(roots, criteria, setting)
        Dim levels As New List(Of String)
        ' Follows only the first root and then each node's first child, down one path; no roots
        ' gives an empty array.
        Dim node = roots.FirstOrDefault()
        While node IsNot Nothing
            levels.Add(node.PriorityLevel & ":" & node.ParticipationCount)
            node = node.Children.FirstOrDefault()
        End While
        Return levels.ToArray()
    End Function

    Public Sub SaveClinicHoursTemplate(ClinicID As Integer, Name As String)
        Dim template As New ClinicHoursTemplate With {.Clinic = New Clinic With {.ID = ClinicID}, .Name = Name, .IsEnabled = True, .AppointmentTemplateDurationTypeID = 1}
        template.AddOrUpdateClinicHoursTemplate(New List(Of Integer))
    End Sub

    ''' <summary>Imports every clinic hours template of the source clinic; returns the last copy's ID.</summary>
    Public Function ImportClinicHoursTemplates(SourceClinicID As Integer, DestinationClinicID As Integer) As Integer
        ' Every hours template of the source clinic becomes one import entry with its ID, name and
        ' the hours template type; no appointment types are carried.
        Dim import As New AppointmentTemplateImport With {
            .SourceClinic = New Clinic With {.ID = SourceClinicID}, .DestinationClinic = New Clinic With {.ID = DestinationClinicID},
            .AppointmentTemplateImportTemplates = AppointmentModule.GetAllClinicHoursTemplatesList(SourceClinicID).
                Select(Function(t) New AppointmentTemplateImportTemplate With {.SourceTemplateID = t.ID, .TemplateName = t.Name, .TemplateTypeID = CInt(AppointmentModule.TemplateType.HoursOfOperationTemplate)}).ToList(),
            .AppointmentTemplateImportAppointmentTypes = New List(Of AppointmentTemplateImportAppointmentType)}
        ' Last() throws if the source clinic had no hours templates; with one template it is that
        ' template's copy.
        Return AppointmentTemplateImport.ImportTemplates(import).AppointmentTemplateImportTemplates.Last().DestinationTemplateID
    End Function

    Public Function ClinicHoursTemplateNames(ClinicID As Integer) As String()
        Return AppointmentModule.GetAllClinicHoursTemplatesList(ClinicID).Select(Function(t) t.Name).ToArray()
    End Function

    ''' <summary>The imports into the clinic as "source>destination:copy IDs".</summary>
    Public Function ImportHistory(DestinationClinicID As Integer) As String()
        Return AppointmentTemplateImport.GetTemplatesImported(DestinationClinicID).
            Select(Function(i) i.SourceClinic.ID & ">" & i.DestinationClinic.ID & ":" & String.Join(",", i.AppointmentTemplateImportTemplates.Select(Function(t) t.DestinationTemplateID))).ToArray()
    End Function

    ''' <summary>A day template with one regular slot from StartHour to EndHour offering the type; returns its ID.</summary>
    Public Function SaveSlotTemplateWithSlot(ClinicID As Integer, AppointmentTypeID As Integer, StartHour As Integer, EndHour As Integer) As Integer
        Dim template As New AppointmentSlotTemplate With {.Clinic = New Clinic With {.ID = ClinicID}, .Name = "Reschedule " & ClinicID, .IsNumberTemplate = True, .AppointmentTemplateDurationTypeID = 1, .IsEnabled = True}
        Dim slot As New AppointmentSlotTemplateTimeSlot With {.StartTime = TimeSpan.FromHours(StartHour), .EndTime = TimeSpan.FromHours(EndHour), .NumberOfConcurrencySlots = 1}
        slot.AppointmentTypes = New List(Of AppointmentSlotTemplateTimeSlotAppointmentType) From {New AppointmentSlotTemplateTimeSlotAppointmentType With {.AppointmentType = New AppointmentType With {.ID = AppointmentTypeID}}}
        template.TimeSlots = New List(Of AppointmentSlotTemplateTimeSlot) From {slot}
        template.AddOrUpdateAppointmentSlotTemplate()
        Return template.ID
    End Function

    Public Sub ApplySlotTemplate(ClinicID As Integer, TemplateID As Integer, Day As Date)
        MasterCalendarDay.ApplyTemplateOnSelectedDates(New TemplateApplied With {.ClinicID = ClinicID, .TemplateTypeID = 2, .TemplateID = TemplateID, .AppointmentTemplateDurationTypeID = 1,
                                                       .AppliedTemplateName = "Reschedule", .FromDate = Day, .ToDate = Day,
                                                       .TemplateAppliedDates = New List(Of TemplateAppliedDate) From {New TemplateAppliedDate With {.AppliedDate = Day}}})
    End Sub

    Public Function SaveAppointmentGetID(ClinicID As Integer, FamilyID As Integer, IndividualID As Integer, AppointmentTypeID As Integer, Day As Date, Hour As Integer) As Integer
        SaveAppointment(ClinicID, FamilyID, IndividualID, AppointmentTypeID, Day, Hour, False)
        ' Finds the new appointment's ID among the family's scheduled appointments; Single throws
        ' unless it is the individual's only one that day.
        Return New Family With {.ID = FamilyID}.GetScheduledAppointmentsForIndividuals().Where(Function(a) a.IndividualID = IndividualID AndAlso a.ScheduledDate = Day).Single().ID
    End Function

    ''' <summary>Each appointment as "ID>new date and start", then each notice as "family:participants".</summary>
    Public Function RescheduleInMass(ClinicID As Integer, SelectedDate As Date, AppointmentIDs As Integer()) As String()
        Dim notices As New List(Of RescheduleAppointmentPrintField)
        ' The method fills notices as well as returning the moves; each move pairs the original
        ' appointment with its new one.
        Dim moves = AppointmentModule.GetFirstAvailabilityForRescheduleAppointmentsInMass(ClinicID, SelectedDate, False, AppointmentIDs.ToList(), notices)
        Return moves.Select(Function(m) m.Item1.ID & ">" & m.Item2.ScheduledDate.ToShortDateString() & " " & m.Item2.ScheduledStartTime.ToString()).
            Concat(notices.Select(Function(n) n.FamilyID & ":" & n.RescheduleParticipantAppointmentDetails.Count)).ToArray()
    End Function


    ''' <summary>A number-based template saved at the clinic; whether its name is taken among the number-based, the resource-based, and another name among the number-based.</summary>
    Public Function TemplateNameTaken(ClinicID As Integer) As Boolean()
        SaveSlotTemplate(ClinicID, "Morning Clinic", True, 1, True)
        Return {AppointmentModule.CheckIfTemplateNameIsAlreadyExists("morning clinic", AppointmentModule.TemplateType.NumberBasedAppointmentTemplates, ClinicID),
                AppointmentModule.CheckIfTemplateNameIsAlreadyExists("morning clinic", AppointmentModule.TemplateType.ResourceBasedAppointmentTemplates, ClinicID),
                AppointmentModule.CheckIfTemplateNameIsAlreadyExists("evening clinic", AppointmentModule.TemplateType.NumberBasedAppointmentTemplates, ClinicID)}
    End Function

    ''' <summary>A day template with a 9 to 11 slot of the type applied in 3 days; the slots the availability search finds, as "day offset start-end".</summary>
    Public Function AppliedSlots(ClinicID As Integer, AppointmentTypeID As Integer) As String()
        ' Saves the slot template and then applies it 3 days from today; applying needs the
        ' template's ID, so the order matters.
        ApplySlotTemplate(ClinicID, SaveSlotTemplateWithSlot(ClinicID, AppointmentTypeID, 9, 11), Date.Today.AddDays(3))
        Dim criteria As New AppointmentAvailabilitySearchCriteria With {.ClinicID = ClinicID, .StartDate = Date.Today, .EndDate = Date.Today.AddDays(10),
            .AppointmentTypeSearchFilters = New List(Of AppointmentTypeSearchFilter) From {New AppointmentTypeSearchFilter With {.AppointmentTypeID = AppointmentTypeID}}}
        ' Day offsets count from today's date with the time dropped, giving values such as "3
        ' 09:00:00-11:00:00".
        Return AppointmentModule.SearchAppointmentsForAvailability(criteria).SelectMany(Function(d) d.MasterCalendarSlots.Select(Function(s) (d.ScheduledDate.Date - Date.Today).Days & " " & s.StartTime.ToString() & "-" & s.EndTime.ToString())).ToArray()
    End Function
    ''' <summary>
    ''' Call List's Remove of the clinic's waiting applicant of that name with the first active reason the popup offers
    ''' (WaitListRemove): "those of the name still waiting|the removed entry's name and reason" as the removed list shows them.
    ''' </summary>
    Public Function RemoveFromWaitList(ClinicID As Integer, Name As String) As String
        ' A lambda, so each call queries the current list afresh and the count after removal
        ' reflects the removal.
        Dim waiting = Function() CallList.GetAllWithExtendedProperties(ClinicID, Nothing, Nothing, CallList.CallListStatus.CURRENT).Where(Function(c) c.IndividualName = Name).ToList()
        ' Single throws unless exactly one current entry has that name.
        Dim entry = waiting().Single()
        ' Takes the first active reason by display order; First throws if no reason is active.
        Dim reason = Configuration.Current.WaitListRemovalReasons.Where(Function(r) r.IsActive).OrderBy(Function(r) r.DisplayOrder).First()
        CallList.Remove(entry.ID, 1, reason.ID)
        Dim removed = CallList.GetAllWithExtendedProperties(ClinicID, Nothing, Nothing, CallList.CallListStatus.INACTIVE).Single(Function(c) c.ID = entry.ID)
        Return waiting().Count & "|" & removed.IndividualName & " " & removed.RemovalReason.Name
    End Function

End Class
