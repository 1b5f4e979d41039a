<Collection("DataServices")>
Public Class LocalAgencyAnalysisTests

    Private ReadOnly m_Client As LocalAgencyAnalysisClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of LocalAgencyAnalysisClient)()
    End Sub

    <Fact>
    Public Sub IssuanceClinicsComeWithTheirWorkingDaysAndHours()
        Assert.Equal("1 True 0", m_Client.IssuanceOutsideHours(New Date(2033, 5, 2, 20, 0, 0)))
    End Sub

End Class

''' <summary>The model calls of the local agency and clinic analysis reports.</summary>
Public Class LocalAgencyAnalysisClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' An instrument issued at clinic 1 at that time, read back as the outside-hours report reads it:
    ''' "issuances in the month, issued on a working day of its clinic, opening spans covering the time".
    ''' </summary>
    Public Function IssuanceOutsideHours(Issued As Date) As String
        Call New FoodInstrument With {.FamilyID = 9391, .ClinicID = 1, .IssuedDate = Issued}.Save(1)
        Dim monthStart As New Date(Issued.Year, Issued.Month, 1)
        Dim issuances = FoodInstrument.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(monthStart, monthStart.AddMonths(1).AddDays(-1), New List(Of Integer) From {1})
        Dim issuanceClinic As Clinic = Clinic.GetClinic(issuances.Single().ClinicID)
        Return issuances.Count & " " & issuanceClinic.WorkingDays.Contains(Issued.DayOfWeek) & " " &
            issuanceClinic.DefaultHoursOfOperation.Where(Function(_H) _H.StartTime <= Issued.TimeOfDay AndAlso _H.EndTime >= Issued.TimeOfDay).Count()
    End Function

End Class
