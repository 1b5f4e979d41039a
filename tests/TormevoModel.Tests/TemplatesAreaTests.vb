<Collection("DataServices")>
Public Class TemplatesAreaTests

    Private ReadOnly m_Client As TemplatesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of TemplatesClient)()
    End Sub

    <Fact>
    Public Sub ApplyingATemplateIsRefusedOnBookedDaysAndKeptInTheClinicsHistory()
        Dim booked As New Date(2031, 3, 4)
        Dim free As New Date(2031, 3, 5)

        Assert.Equal({booked}, m_Client.ConflictingDates(71, booked, {booked, free}))
        Dim appliedID = m_Client.Apply(71, "Mornings", {free})

        Assert.Equal({appliedID.ToString() & ":Mornings:" & free.ToShortDateString()}, m_Client.History(71))
        Assert.Empty(m_Client.History(72))
    End Sub

    <Fact>
    Public Sub TemplateListsKeepTheClinicsTemplatesOfThatKindAndDurationAndDropDisabledOnesWhenActiveOnly()
        Dim dayEnabled = m_Client.SaveSlotTemplate(73, "Day A", True, 1, True)
        Dim dayDisabled = m_Client.SaveSlotTemplate(73, "Day B", True, 1, False)
        m_Client.SaveSlotTemplate(73, "Week A", True, 2, True)
        m_Client.SaveSlotTemplate(73, "Resource A", False, 1, True)
        m_Client.SaveSlotTemplate(74, "Other clinic", True, 1, True)

        Assert.Equal({dayEnabled}, m_Client.NumberBasedList(73, 1, True))
        Assert.Equal({dayEnabled, dayDisabled}, m_Client.NumberBasedList(73, 1, False))
    End Sub

End Class

Public Class TemplatesClient
    Inherits MarshalByRefObject

    ''' <summary>Books an appointment at the clinic on Booked, then asks which of the dates clash with applying a template.</summary>
    Public Function ConflictingDates(ClinicID As Integer, Booked As Date, Dates As Date()) As Date()
        AppointmentModule.AddOrUpdateAppointments(New List(Of Appointment) From {New Appointment With {.ClinicID = ClinicID, .ScheduledDate = Booked, .ScheduledStartTime = TimeSpan.FromHours(9), .ScheduledEndTime = TimeSpan.FromHours(10)}}, False, False)
        Return MasterCalendarDay.CheckIfWeCanApplyTemplateOnSelectedDates(ClinicID, AppointmentModule.TemplateType.NumberBased, AppointmentModule.AppointmentTemplateDurationType.Day, 1, Dates.Min(), Dates.Max(), Dates.ToList(), False).
            Where(Function(c) c.HasConflicts).Select(Function(c) c.CalendarDate).ToArray()
    End Function

    Public Function Apply(ClinicID As Integer, TemplateName As String, Dates As Date()) As Integer
        Return MasterCalendarDay.ApplyTemplateOnSelectedDates(New TemplateApplied With {.ClinicID = ClinicID, .TemplateTypeID = 2, .TemplateID = 1, .AppointmentTemplateDurationTypeID = 1,
                                                             .AppliedTemplateName = TemplateName, .FromDate = Dates.Min(), .ToDate = Dates.Max(),
                                                             .TemplateAppliedDates = Dates.Select(Function(d) New TemplateAppliedDate With {.AppliedDate = d}).ToList()})
    End Function

    ''' <summary>The clinic's apply history as "ID:name:dates".</summary>
    Public Function History(ClinicID As Integer) As String()
        Return MasterCalendarDay.GetTemplateApplieds(ClinicID).Select(Function(t) t.ID.ToString() & ":" & t.AppliedTemplateName & ":" & String.Join(",", t.TemplateAppliedDates.Select(Function(d) d.AppliedDate.ToShortDateString()))).ToArray()
    End Function

    Public Function SaveSlotTemplate(ClinicID As Integer, Name As String, IsNumberTemplate As Boolean, DurationTypeID As Integer, IsEnabled As Boolean) As Integer
        Dim template As New AppointmentSlotTemplate With {.Clinic = New Clinic With {.ID = ClinicID}, .Name = Name, .IsNumberTemplate = IsNumberTemplate,
                                                          .AppointmentTemplateDurationTypeID = DurationTypeID, .IsEnabled = IsEnabled}
        template.AddOrUpdateAppointmentSlotTemplate()
        Return template.ID
    End Function

    Public Function NumberBasedList(ClinicID As Integer, DurationTypeID As Integer, IsActiveOnly As Boolean) As Integer()
        Return AppointmentModule.GetNumberBasedAppointmentTemplateList(ClinicID, DurationTypeID, IsActiveOnly).Select(Function(t) t.ID).OrderBy(Function(i) i).ToArray()
    End Function

End Class
