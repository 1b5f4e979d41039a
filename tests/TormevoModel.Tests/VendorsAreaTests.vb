<Collection("DataServices")>
Public Class VendorsAreaTests

    Private ReadOnly m_Client As VendorsAreaClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorsAreaClient)()
    End Sub

    <Fact>
    Public Sub LocalAgencyMonitoringSaveKeepsTheRescheduledClinicMonitoring()
        Dim id = m_Client.ScheduleClinicMonitoring(7701, 7702, #2026-11-02#, #2026-11-04#)
        Assert.NotEqual(0, id)
        Assert.Equal(id, m_Client.ScheduleClinicMonitoring(7701, 7702, #2026-11-09#, #2026-11-10#, id))
        Assert.Equal({"2026-11-09"}, m_Client.ScheduledStarts(7701))
    End Sub

End Class

''' <summary>The vendor-area calls of the tests, made in the client's domain.</summary>
Public Class VendorsAreaClient
    Inherits MarshalByRefObject

    ''' <summary>Schedules an on-site monitoring of the clinic as LocalAgencyMonitoring's Save stores it; returns its ID.</summary>
    Public Function ScheduleClinicMonitoring(LocalAgencyID As Integer, ClinicID As Integer, StartDate As Date, EndDate As Date, Optional ID As Integer = 0) As Integer
        Return LocalAgencyMonitoring.AddOrUpdateClinicMonitoring(New ClinicMonitoring With {.ID = ID, .LocalAgencyID = LocalAgencyID, .ClinicID = ClinicID,
                                                                                                  .ScheduledStartDate = StartDate, .ScheduledEndDate = EndDate,
                                                                                                  .IsOnSiteMonitoring = True, .IsSchedule = True})
    End Function

    Public Function ScheduledStarts(LocalAgencyID As Integer) As String()
        Return LocalAgencyMonitoring.GetClinicMonitoringByLocalAgencyID(LocalAgencyID).Select(Function(m) m.ScheduledStartDate.Value.ToString("yyyy-MM-dd")).ToArray()
    End Function

End Class
