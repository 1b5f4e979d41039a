<Collection("DataServices")>
Public Class VendorOperationsTests

    Private ReadOnly m_Client As VendorOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorOperationsClient)()
    End Sub

    <Fact>
    Public Sub NteRuleNameIsTakenOnceTheRuleIsSaved()
        Assert.Equal("False|True|Dairy Rule 2026", m_Client.SaveRule("Dairy Rule 2026"))
    End Sub

End Class

''' <summary>The NTE rule calls of the tests, made in the client's domain.</summary>
Public Class VendorOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>Checks the name, saves a rule of that name and checks it again (in other case); answers "taken before|taken after|rule read back".</summary>
    Public Function SaveRule(Name As String) As String
        Dim before As Boolean = NTERule.CheckNTERuleName(Name)
        Dim id As Integer = NTERule.AddOrUpdateNteRule(New NTERule With {.Name = Name, .ActiveDate = Date.Today, .SpanInDays = 30})
        Return before & "|" & NTERule.CheckNTERuleName(Name.ToUpper()) & "|" & NTERule.GetNteRule(id).Name
    End Function

End Class
