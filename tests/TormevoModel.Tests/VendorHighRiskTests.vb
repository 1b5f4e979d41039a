<Collection("DataServices")>
Public Class VendorHighRiskTests

    Private ReadOnly m_Client As VendorHighRiskClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorHighRiskClient)()
    End Sub

    <Fact>
    Public Sub RemovalEndsTheHighRiskAndSavingReasonsAgainReplacesThem()
        Dim id = m_Client.Indicate(8801)
        Assert.Equal({id}, m_Client.CurrentIDs(8801))
        Assert.Equal({1, 2, 3}, m_Client.SaveReasons(id, 1, 2, 3))
        Assert.Equal({3}, m_Client.SaveReasons(id, 3))

        m_Client.Remove(8801)
        Assert.Empty(m_Client.CurrentIDs(8801))
    End Sub

    <Fact>
    Public Sub HighRiskIndicatedWithASeededReasonReopensWithIt()
        Assert.Equal({"Participant complaints"}, m_Client.IndicateWithFirstReason(8802))
    End Sub

End Class

''' <summary>The vendor high risk calls of the tests, made in the client's domain.</summary>
Public Class VendorHighRiskClient
    Inherits MarshalByRefObject

    ''' <summary>Marks the vendor high risk with no expiration date, as HighRiskIndication does; returns the record's ID.</summary>
    Public Function Indicate(VendorID As Integer) As Integer
        Return VendorHighRisk.InsertOrUpdateHighRisk(New VendorHighRisk With {.VendorID = VendorID, .EffectiveDate = TormevoDateTime.Now}).ID
    End Function

    Public Function CurrentIDs(VendorID As Integer) As Integer()
        Return VendorHighRisk.GetCurrentHighRisksByVendor(VendorID).Select(Function(h) h.ID).ToArray()
    End Function

    ''' <summary>Saves these lookup reasons for the record; returns the lookup IDs then stored for it.</summary>
    Public Function SaveReasons(HighRiskID As Integer, ParamArray LookupIDs As Integer()) As Integer()
        VendorHighRiskReason.InsertOrUpdateHighRiskReasons(LookupIDs.Select(Function(l) New VendorHighRiskReason With {.VendorHighRiskID = HighRiskID, .lkVendorHighRiskReasonID = l}).ToList())
        Return VendorHighRiskReason.GetHighRiskReasonsByHighRiskID(HighRiskID).Select(Function(r) r.lkVendorHighRiskReasonID).ToArray()
    End Function

    ''' <summary>
    ''' Marks the vendor high risk as HighRiskIndication saves it, with the first reason of the page's list (Configuration's
    ''' VendorHighRiskReasons; the page refuses none); answers the reasons the page moves to its chosen list on reopening.
    ''' </summary>
    Public Function IndicateWithFirstReason(VendorID As Integer) As String()
        Dim reasons = Configuration.Current.VendorHighRiskReasons
        SaveReasons(Indicate(VendorID), reasons.First().ID)
        Dim stored = VendorHighRiskReason.GetHighRiskReasonsByHighRiskID(VendorHighRisk.GetCurrentHighRisksByVendor(VendorID)(0).ID)
        Return reasons.Where(Function(r) stored.Any(Function(s) s.lkVendorHighRiskReasonID = r.ID)).Select(Function(r) r.Name).ToArray()
    End Function

    ''' <summary>Ends the record now, as HighRiskRemoval does.</summary>
    Public Sub Remove(VendorID As Integer)
        Dim current = VendorHighRisk.GetCurrentHighRisksByVendor(VendorID)(0)
        current.ExpirationDate = TormevoDateTime.Now
        VendorHighRisk.InsertOrUpdateHighRisk(current)
    End Sub

End Class
