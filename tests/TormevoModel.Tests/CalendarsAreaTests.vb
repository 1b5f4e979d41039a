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

End Class
