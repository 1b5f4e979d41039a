<Collection("DataServices")>
Public Class HolidaysRoomsAndSWOTTests

    Private ReadOnly m_Client As HolidaysRoomsAndSWOTClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of HolidaysRoomsAndSWOTClient)()
    End Sub

    <Fact>
    Public Sub StateHolidaysAreListedOnceEach()
        Assert.Equal({"2026-01-01 New Year's Day", "2026-07-03 Independence Day (observed)", "2026-11-26 Thanksgiving Day", "2026-12-25 Christmas Day"},
                     m_Client.StateHolidays(StateAgencyID:=1, Year:=2026))
    End Sub

    <Fact>
    Public Sub SeededClinicHasItsRooms()
        Dim rooms = "Appointments, Waiting Room, Certification Room, Nutrition Education Room"
        Assert.Equal(rooms & "|" & rooms, m_Client.ClinicRooms(ClinicID:=1))
    End Sub

    <Fact>
    Public Sub SWOTSavedForAMonitoringReadsBack()
        Assert.Equal("Staff|Space|Outreach|Turnover", m_Client.SaveSWOTOfSeededMonitoring(LocalAgencyID:=1))
    End Sub

End Class

''' <summary>The calls of the tests, made in the client's domain.</summary>
Public Class HolidaysRoomsAndSWOTClient
    Inherits MarshalByRefObject

    ''' <summary>The state's holidays of the year as System Settings lists them: "yyyy-MM-dd name".</summary>
    Public Function StateHolidays(StateAgencyID As Integer, Year As Integer) As String()
        Return (From h In AppointmentModule.GetAllStateHolidays(StateAgencyID)
                Where h.HolidayDate.Year = Year
                Order By h.HolidayDate
                Select h.HolidayDate.ToString("yyyy-MM-dd") & " " & h.Name).ToArray()
    End Function

    ''' <summary>The clinic's room names as Clinic Room Navigation and CreateAndMaintainClinic read them, then as the clinic dashboard does.</summary>
    Public Function ClinicRooms(ClinicID As Integer) As String
        Return String.Join(", ", ClinicRoom.GetByClinicID(ClinicID).Select(Function(r) r.ClinicRoomName)) & "|" &
               String.Join(", ", ClinicRoom.GetByClinicIDWithDetails(ClinicID, Date.Now.AddHours(-1), Date.Now.AddHours(1)).Select(Function(r) r.ClinicRoomName))
    End Function

    ''' <summary>Opens the S.W.O.T. analysis of the agency's first monitoring as the popup does, fills and saves it, and reads it back.</summary>
    Public Function SaveSWOTOfSeededMonitoring(LocalAgencyID As Integer) As String
        Dim monitoringID = LocalAgencyMonitoring.GetClinicMonitoringByLocalAgencyID(LocalAgencyID).First().LocalAgencyMonitoringID
        Dim swot = If(LocalAgencyMonitoringSWOT.GetLocalAgencySWOTByLocalAgencyMonitoringID(monitoringID), New LocalAgencyMonitoringSWOT With {.LocalAgencyMonitoringID = monitoringID})
        swot.Strengths = "Staff" : swot.Weaknesses = "Space" : swot.Opportunities = "Outreach" : swot.Threats = "Turnover"
        swot.ID = LocalAgencyMonitoringSWOT.AddOrUpdateLocalAgencyMonitoringSWOT(swot)
        Dim read = LocalAgencyMonitoringSWOT.GetLocalAgencySWOTByLocalAgencyMonitoringID(monitoringID)
        Return String.Join("|", read.Strengths, read.Weaknesses, read.Opportunities, read.Threats)
    End Function

End Class
