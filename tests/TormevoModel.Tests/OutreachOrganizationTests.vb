<Collection("DataServices")>
Public Class OutreachOrganizationTests

    Private ReadOnly m_Client As OutreachOrganizationClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of OutreachOrganizationClient)()
    End Sub

    <Fact>
    Public Sub NewOrganizationFindsSavedOneByNameAndAddressButNotItself()
        Assert.Equal("True 1|False 0", m_Client.SaveThenCheck())
    End Sub

End Class

''' <summary>The outreach organization calls of the tests, made in the client's domain.</summary>
Public Class OutreachOrganizationClient
    Inherits MarshalByRefObject

    ''' <summary>Saves one organization, then checks a new one and the saved one against it: "name address|name address".</summary>
    Public Function SaveThenCheck() As String
        Dim address As New Address With {.StreetAddress1 = "1 t4 Way", .City = "Springfield", .ZipCode = "12345"}
        Dim saved = New OutreachOrganization With {.Name = "t4 Outreach"}.InsertOrUpdateOutreachOrganization(New List(Of OutreachOrganizationContactPerson), address, New List(Of OutreachOrganizationHoursOfOperation), New List(Of OutreachOrganizationToClinic), New List(Of OutreachOrganizationToClinic))
        Dim other As New OutreachOrganization
        Dim same As New Address With {.StreetAddress1 = " 1 T4 way", .City = "springfield", .ZipCode = "12345"}
        Return other.DuplicateCheck("T4 OUTREACH") & " " & other.FindDuplicateOutreachs(same).Count & "|" &
               saved.DuplicateCheck("t4 Outreach") & " " & saved.FindDuplicateOutreachs(same).Count
    End Function

End Class
