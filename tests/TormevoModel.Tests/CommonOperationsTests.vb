<Collection("DataServices")>
Public Class CommonOperationsTests

    Private ReadOnly m_Client As CommonOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of CommonOperationsClient)()
    End Sub

    <Fact>
    Public Sub OutreachOrganizationIsFoundByTheClinicItServes()
        Assert.Equal("Sunrise Food Pantry||1|5", m_Client.SaveAndSearch("Sunrise Food Pantry"))
    End Sub

End Class

''' <summary>The outreach organization calls of the tests, made in the client's domain.</summary>
Public Class CommonOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Saves an organization serving the seeded clinic and searches for it by name and by another local agency;
    ''' answers "found by clinic|found by another agency|clinic links|organization types".
    ''' </summary>
    Public Function SaveAndSearch(Name As String) As String
        Dim organization As New OutreachOrganization With {.Name = Name, .lkOutreachOrganizationTypeID = 2}
        Dim served As New OutreachOrganizationToClinic With {.StateAgencyID = 1, .LocalAgencyID = 1, .ClinicID = 1}
        organization = organization.InsertOrUpdateOutreachOrganization(New List(Of OutreachOrganizationContactPerson), Nothing, New List(Of OutreachOrganizationHoursOfOperation), New List(Of OutreachOrganizationToClinic), New List(Of OutreachOrganizationToClinic) From {served})
        Dim byClinic = OutreachOrganization.SearchOutreachOrganization(Nothing, 2, "Sunrise", 1, New List(Of Integer), New List(Of Integer) From {1})
        Dim byOtherAgency = OutreachOrganization.SearchOutreachOrganization(Nothing, Nothing, "Sunrise", 1, New List(Of Integer) From {99}, New List(Of Integer))
        Dim links = OutreachOrganizationToClinic.GetOutreachOrganizationToClinics(organization.ID, Nothing, Nothing)
        Return String.Join(",", byClinic.Select(Function(o) o.Name)) & "|" & String.Join(",", byOtherAgency.Select(Function(o) o.Name)) & "|" &
            links.Where(Function(l) l.ClinicID <> 0).Count & "|" & OutreachOrganization.GetOutreachOrganizationTypes().Count
    End Function

End Class
