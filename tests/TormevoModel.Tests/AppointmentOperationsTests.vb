<Collection("DataServices")>
Public Class AppointmentOperationsTests

    Private ReadOnly m_Client As AppointmentOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of AppointmentOperationsClient)()
    End Sub

    <Fact>
    Public Sub NutritionEducationListsAndContactDetailsComeFromTheStore()
        Assert.Equal("Breastfeeding,Healthy Eating,Physical Activity|WIC Online Learning|True", m_Client.TopicsProvidersAndDetailUpdate())
    End Sub

End Class

''' <summary>The nutrition education calls of the tests, made in the client's domain.</summary>
Public Class AppointmentOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The seeded topics and providers (the first ones stored; other tests add more) as the maintenance screens read them, then a contact detail saved and saved again
    ''' under its ID: "topics|providers|the update kept the ID".
    ''' </summary>
    Public Function TopicsProvidersAndDetailUpdate() As String
        Dim topics = String.Join(",", NutritionEducationTopic.GetNutritionEducationTopics().OrderBy(Function(t) t.ID).Take(3).Select(Function(t) t.Subject))
        Dim providers = String.Join(",", NutritionalEducationProvider.GetNutritionEducationProviders().OrderBy(Function(p) p.ID).Take(1).Select(Function(p) p.Name))
        Dim detail As New NutritionEducationContactDetail With {.NutritionEducationContactID = 4401, .CompletionDate = Date.Today}
        Dim id As Integer = NutritionEducationContactDetail.SaveOrUpdateNutritionEducationContactDetail(detail, 0)
        Dim again As Integer = NutritionEducationContactDetail.SaveOrUpdateNutritionEducationContactDetail(New NutritionEducationContactDetail With {.NutritionEducationContactID = 4401}, id)
        Return topics & "|" & providers & "|" & (id > 0 AndAlso again = id)
    End Function

End Class
