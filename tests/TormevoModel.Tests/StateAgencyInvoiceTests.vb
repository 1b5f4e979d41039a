''' <summary>The previous state agency invoice the invoice screens start from, through the model against the stand-in.</summary>
<Collection("DataServices")>
Public Class StateAgencyInvoiceTests

    Private ReadOnly m_Client As StateAgencyInvoiceClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of StateAgencyInvoiceClient)()
    End Sub

    <Fact>
    Public Sub LastInvoiceIsTheLatestRedemptionOfItsKind()
        ' Saved out of date order, so the latest non-EBT invoice (May) is neither the first nor
        ' the last one saved.
        m_Client.Save(#3/1/2020#, IsEBT:=False)
        m_Client.Save(#5/1/2020#, IsEBT:=False)
        m_Client.Save(#4/1/2020#, IsEBT:=False)
        m_Client.Save(#9/1/2020#, IsEBT:=True)

        ' The lookup takes the latest date within its kind; the September EBT invoice does not
        ' affect the non-EBT answer.
        Assert.Equal(#5/1/2020#, m_Client.LastRedemptionDate(IsEBT:=False))
        Assert.Equal(#9/1/2020#, m_Client.LastRedemptionDate(IsEBT:=True))
    End Sub

End Class

''' <summary>The calls of StateAgencyInvoiceTests, made in the client's domain.</summary>
Public Class StateAgencyInvoiceClient
    Inherits MarshalByRefObject

    Public Sub Save(LastRedemptionDate As Date, IsEBT As Boolean)
        ' Call lets a statement start with New, so the save runs on the freshly built invoice.
        Call New StateAgencyInvoice With {.LastRedemptionDate = LastRedemptionDate, .IsEBT = IsEBT}.SaveOrUpdateStateAgencyInvoice()
    End Sub

    Public Function LastRedemptionDate(IsEBT As Boolean) As Date
        Return StateAgencyInvoice.GetLastStateAgencyInvoiceTransaction(IsEBT).LastRedemptionDate
    End Function

End Class
