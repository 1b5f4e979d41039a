''' <summary>
''' Woman Measurements (NavPage 410), Nutrition Education Contact (NavPage 167) and the age the participant screens show,
''' through the model calls each page makes.
''' </summary>
<Collection("DataServices")>
Public Class MeasurementsAndNutritionEducationTests

    Private ReadOnly m_Client As MeasurementsAndNutritionEducationClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of MeasurementsAndNutritionEducationClient)()
    End Sub

    <Fact>
    Public Sub WomansTwoMeasurementsReadBackAsTwo()
        Assert.Equal("2 1", m_Client.WomanMeasurementHistory())
    End Sub

    <Fact>
    Public Sub DeletedMeasurementLeavesTheApplication()
        Assert.Equal("0 True True", m_Client.ApplicationMeasurementAfterDelete())
    End Sub

    <Fact>
    Public Sub FamilyRefusalSavedTwiceTheSameDayIsCheckedWithoutError()
        Assert.Equal("2 refused, 0 took a class", m_Client.SecondFamilyRefusalCheck())
    End Sub

    <Fact>
    Public Sub ClassTakenTodayIsInThePagesList()
        Assert.Equal({"Lena Ortiz"}, m_Client.ClassTakenToday())
    End Sub

    <Fact>
    Public Sub AgeShowsYearsAndMonths()
        Assert.Equal("2 Years and 3 Months", m_Client.AgeText())
    End Sub

End Class

''' <summary>The model calls of the measurement, nutrition education and participant screens, made in the client's domain.</summary>
Public Class MeasurementsAndNutritionEducationClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' WomanAnthropometricContactVM.OnSave for two measurements (stored on the woman, then on her application), the
    ''' history the page then reads, and the history after its Delete of one.
    ''' </summary>
    Public Function WomanMeasurementHistory() As String
        Dim woman As New Woman With {.ID = 9471}
        Dim application As New Application With {.IndividualID = woman.ID}
        For Each measured As Date In {TormevoDate.Today.AddDays(-7), TormevoDate.Today}
            Dim contact As New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = measured, .ContactDate = measured, .Weight = New Weight(MeasurementType.Metric, 60D)}
            woman.SaveWomanAnthropometricContact(contact)
            application.AddOrUpdateAnthropometricContact(contact)
        Next
        Dim history = woman.GetAnthropometricContactHistoryForWoman()
        woman.DeleteAnthropometricContactHistoryItem(history.First().Contact.ID)
        Return history.Count & " " & woman.GetAnthropometricContactHistoryForWoman().Count
    End Function

    ''' <summary>
    ''' WomanAnthropometricContactVM.OnSave of today's measurement (on the woman, then on her application), OnDeleteHistory
    ''' of it, and the application as the page's Application property reads it (cached before the delete; its contact ID
    ''' and whether it holds none) and as the open participant holds it (whether it holds none).
    ''' </summary>
    Public Function ApplicationMeasurementAfterDelete() As String
        Dim woman As New Woman With {.ID = 9476}
        Dim contact As New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = TormevoDate.Today, .ContactDate = TormevoDate.Today, .Weight = New Weight(MeasurementType.Metric, 60D)}
        woman.SaveWomanAnthropometricContact(contact)
        woman.Application = New Application With {.IndividualID = woman.ID, .Individual = woman}
        woman.Application.AddOrUpdateAnthropometricContact(contact)
        Cache.Retrieve(Of Application)(woman.ID)
        woman.DeleteAnthropometricContactHistoryItem(contact.ID)
        Dim reread = Cache.Retrieve(Of Application)(woman.ID)
        Return reread.AnthropometricContactID & " " & (reread.AnthropometricContact Is Nothing) & " " & (woman.Application.AnthropometricContact Is Nothing)
    End Function

    ''' <summary>The family's refusal as SaveFamilyRefusal stores it (one contact with one refusal per member).</summary>
    Private Shared Sub SaveFamilyRefusal(Members As List(Of Individual))
        Dim contacts As New List(Of NutritionEducationContact)
        For Each member In Members
            Dim contact As New NutritionEducationContact With {.IndividualID = member.ID, .Individual = member, .ContactDate = TormevoDate.Today, .WasNutritionEducationOffered = True}
            contact.NutritionEducationContactRefusals.Add(New NutritionEducationContactRefusal With {.RefusedDate = TormevoDate.Today})
            contacts.Add(contact)
        Next
        Call New NutritionEducationContact().SaveNutrionEducationContact(contacts)
    End Sub

    ''' <summary>
    ''' NutritionEducationContactRefusalVM, a family's second refusal today: the list the reopened page loads (Initialize,
    ''' "R") read by its two checks (CheckAlreadyRefused: refusals; CheckingAlreadyClassTaken: details).
    ''' </summary>
    Public Function SecondFamilyRefusalCheck() As String
        Dim members As New List(Of Individual) From {New Woman With {.ID = 9472, .FirstName = "Ana", .LastName = "Ruiz"},
                                                     New Child With {.ID = 9473, .FirstName = "Tomas", .LastName = "Ruiz"}}
        SaveFamilyRefusal(members)
        Dim todays = NutritionEducationContact.GetNutritionEducationContactByIndividualAndDate(members.Select(Function(m) m.ID).ToList(), TormevoDate.Today.Date, "R")
        Return todays.Where(Function(c) c.NutritionEducationContactRefusals.Count > 0).Count() & " refused, " &
            todays.Where(Function(c) c.NutritionEducationContactDetails.Count > 0).Count() & " took a class"
    End Function

    ''' <summary>
    ''' NutritionEducationContactRefusalVM: a member's class contact of today (a contact with a completed class detail) and
    ''' another member's of yesterday; the members the page's "already took a class today" check names from its list.
    ''' </summary>
    Public Function ClassTakenToday() As String()
        Dim lena As New Woman With {.ID = 9474, .FirstName = "Lena", .LastName = "Ortiz"}
        Dim marco As New Child With {.ID = 9475, .FirstName = "Marco", .LastName = "Ortiz"}
        Dim contacts As New List(Of NutritionEducationContact)
        For Each attended In {Tuple.Create(CType(lena, Individual), TormevoDate.Today), Tuple.Create(CType(marco, Individual), TormevoDate.Today.AddDays(-1))}
            Dim contact As New NutritionEducationContact With {.IndividualID = attended.Item1.ID, .Individual = attended.Item1, .ContactDate = attended.Item2}
            contact.NutritionEducationContactDetails.Add(New NutritionEducationContactDetail With {.CompletionDate = attended.Item2,
                .NutritionEducationStatusID = AppointmentModule.NutritionEducationStatus.CompletedAttended})
            contacts.Add(contact)
        Next
        Call New NutritionEducationContact().SaveNutrionEducationContact(contacts)
        Return NutritionEducationContact.GetNutritionEducationContactByIndividualAndDate(New List(Of Integer) From {lena.ID, marco.ID}, TormevoDate.Today.Date, "R").
            Where(Function(c) c.NutritionEducationContactDetails.Count > 0).Select(Function(c) c.Individual.FullName).ToArray()
    End Function

    ''' <summary>The participant age of FamilySubsequentCertification, EditWoman and FamilyMemberVM: a birth date 2 years and 3 months ago.</summary>
    Public Function AgeText() As String
        Return New Age(TormevoDate.Today.AddYears(-2).AddMonths(-3).Date).ToString()
    End Function

End Class
