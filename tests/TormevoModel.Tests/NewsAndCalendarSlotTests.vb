''' <summary>
''' Covers MasterCalendarSlot blocking, which runs in-process, and news visibility, which runs
''' through a NewsClient from the DataServices fixture. The slot test blocks from 9:15 to 9:36 on a
''' 9:00–10:00 slot. Of the quarters 9:00, 9:15, 9:30 and 9:45, only 9:15–9:30 lies wholly inside
''' that range, so only the second byte is set. The copy taken before blocking must stay all zero.
''' NewsTests posts five items with different dates and owners, then compares the sorted IDs that
''' the dashboard and maintenance lists return. The dashboard call for state 7 and clinic 9 keeps
''' only the current state item and the clinic item. The maintenance list keeps every state-7 item,
''' whatever its dates, and leaves out the clinic item and the state-8 item.
''' </summary>
Public Class CalendarSlotTests

    <Fact>
    Public Sub BlockingCoversOnlyTheQuarterHoursWhollyInsideTheRangeAndTheCopyIsItsOwn()
        Dim slot As New MasterCalendarSlot With {.StartTime = TimeSpan.FromHours(9), .EndTime = TimeSpan.FromHours(10), .AvailabilityBits = New Byte(3) {}}
        Dim original = slot.CopyValues()

        slot.MarkTimeSpanAsNotAvailable(Date.Today.AddHours(9.25), Date.Today.AddHours(9.6))

        Assert.Equal(New Byte() {0, 1, 0, 0}, slot.AvailabilityBits)
        Assert.Equal(New Byte() {0, 0, 0, 0}, original.AvailabilityBits)
    End Sub

End Class

<Collection("DataServices")>
Public Class NewsTests

    Private ReadOnly m_Client As NewsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of NewsClient)()
    End Sub

    <Fact>
    Public Sub DashboardShowsCurrentNewsOfTheUsersLevelsOnlyWhileMaintenanceShowsAllOfItsOwn()
        Dim current = m_Client.Post("current", 0, 5, Nothing, Nothing)
        Dim expired = m_Client.Post("expired", -10, -1, Nothing, Nothing)
        Dim future = m_Client.Post("future", 2, 5, Nothing, Nothing)
        Dim clinic = m_Client.Post("clinic", 0, 5, Nothing, 9)
        Dim otherState = m_Client.Post("other", 0, 5, 8, Nothing)

        Assert.Equal({current, clinic}, m_Client.Dashboard(7, 0, 9))
        Assert.Equal({current, expired, future}, m_Client.AllNews(7, 0, 0))
    End Sub

End Class

Public Class NewsClient
    Inherits MarshalByRefObject

    ''' <summary>Saves news for state 7 (or the state/clinic given) effective and expiring that many days from today; returns its ID.</summary>
    Public Function Post(Title As String, EffectiveDays As Integer, ExpiresDays As Integer, StateID As Integer?, ClinicID As Integer?) As Integer
        Dim item As New News With {.Title = Title, .EffectiveDate = Date.Today.AddDays(EffectiveDays), .ExpirationDate = Date.Today.AddDays(ExpiresDays),
                                   .StateID = If(ClinicID.HasValue, Nothing, If(StateID, 7)), .ClinicID = ClinicID}
        item.Save()
        Return item.ID
    End Function

    Public Function Dashboard(StateID As Integer, LAID As Integer, ClinicID As Integer) As Integer()
        Return News.GetDashboardNewsList(StateID, LAID, ClinicID).Select(Function(n) n.ID).OrderBy(Function(i) i).ToArray()
    End Function

    Public Function AllNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As Integer()
        Return News.GetAllNews(StateID, LAID, ClinicID).Select(Function(n) n.ID).OrderBy(Function(i) i).ToArray()
    End Function

End Class
