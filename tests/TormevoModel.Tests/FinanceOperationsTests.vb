<Collection("DataServices")>
Public Class FinanceOperationsTests

    Private ReadOnly m_Client As FinanceOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FinanceOperationsClient)()
    End Sub

    <Fact>
    Public Sub ClosedMonthsAreTheStateAgencysClosesAndAnOpenMonthHasNone()
        Assert.Equal("14|14|0 15", m_Client.CloseMonth(8801, 14, 15))
    End Sub

End Class

''' <summary>The month-end close calls of the tests, made in the client's domain.</summary>
Public Class FinanceOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Closes one participation month for the state agency; answers "closed months|closed month IDs|the open month's close (ID and month)".
    ''' </summary>
    Public Function CloseMonth(StateAgencyID As Integer, ClosedMonthID As Integer, OpenMonthID As Integer) As String
        Dim close As New MonthEndClose With {.StateAgencyID = StateAgencyID, .ParticipationMonthID = ClosedMonthID, .MonthClosedOnDateTime = Date.Now}
        close.Save()
        Dim open As MonthEndClose = MonthEndClose.GetMonthEndCloseByParticipationMonth(OpenMonthID, StateAgencyID)
        Return String.Join(",", MonthEndClose.GetAllClosedMonths(StateAgencyID).Select(Function(c) c.ParticipationMonthID)) & "|" &
            String.Join(",", MonthEndClose.GetClosedParticipationMonthIDs(StateAgencyID)) & "|" & open.ID & " " & open.ParticipationMonthID
    End Function

End Class
