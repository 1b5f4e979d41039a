<Collection("DataServices")>
Public Class VendorsAreaTests

    Private ReadOnly m_Client As VendorsAreaClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorsAreaClient)()
    End Sub

    <Fact>
    Public Sub LocalAgencyMonitoringSaveKeepsTheRescheduledClinicMonitoring()
        Dim id = m_Client.ScheduleClinicMonitoring(7701, 7702, #2026-11-02#, #2026-11-04#)
        Assert.NotEqual(0, id)
        Assert.Equal(id, m_Client.ScheduleClinicMonitoring(7701, 7702, #2026-11-09#, #2026-11-10#, id))
        Assert.Equal({"2026-11-09"}, m_Client.ScheduledStarts(7701))
    End Sub

    <Fact>
    Public Sub VendorOwnerFindDuplicatesNamesTheVendorOfTheSameNamedOwner()
        m_Client.SaveVendorWithOwner("Duplicate Grocer", "Ada", "Ownerby")
        Assert.Equal("Duplicate Grocer", m_Client.DuplicateVendorName("ada", "OWNERBY"))
        Assert.Equal("Ada", m_Client.OwnerFirstName(m_Client.DuplicateOwnerID("Ada", "Ownerby")))
    End Sub

    <Fact>
    Public Sub VendorCheckItemFinishStoresTheFinishedStepInItsAuthorization()
        m_Client.SaveAuthorizationWithStep(8820, 8821)
        m_Client.FinishStep(8821, "signed")
        Assert.Equal("signed", m_Client.FinishedStepComment(8820, 8821))
    End Sub

    <Fact>
    Public Sub UpcAddEditFindsTheUpcInAMinimumInventoryDefinition()
        Assert.False(m_Client.UpcInMinimumInventory(8830))
        m_Client.SaveMinimumInventoryListing(8831, 8830)
        Assert.True(m_Client.UpcInMinimumInventory(8830))
    End Sub

    <Fact>
    Public Sub VendorRepresentativeSaveKeepsTheRepresentative()
        Dim id = m_Client.SaveRepresentative("Rita", "Repp")
        Assert.NotEqual(0, id)
        Assert.Contains("Rita Repp", m_Client.RepresentativeNames())
    End Sub

End Class

''' <summary>The vendor-area calls of the tests, made in the client's domain.</summary>
Public Class VendorsAreaClient
    Inherits MarshalByRefObject

    ''' <summary>Schedules an on-site monitoring of the clinic as LocalAgencyMonitoring's Save stores it; returns its ID.</summary>
    Public Function ScheduleClinicMonitoring(LocalAgencyID As Integer, ClinicID As Integer, StartDate As Date, EndDate As Date, Optional ID As Integer = 0) As Integer
        Return LocalAgencyMonitoring.AddOrUpdateClinicMonitoring(New ClinicMonitoring With {.ID = ID, .LocalAgencyID = LocalAgencyID, .ClinicID = ClinicID,
                                                                                            .ScheduledStartDate = StartDate, .ScheduledEndDate = EndDate,
                                                                                            .IsOnSiteMonitoring = True, .IsSchedule = True})
    End Function

    Public Function ScheduledStarts(LocalAgencyID As Integer) As String()
        Return LocalAgencyMonitoring.GetClinicMonitoringByLocalAgencyID(LocalAgencyID).Select(Function(m) m.ScheduledStartDate.Value.ToString("yyyy-MM-dd")).ToArray()
    End Function

    ''' <summary>Saves a new vendor listing one owner, as the vendor screen saves it.</summary>
    Public Sub SaveVendorWithOwner(VendorName As String, FirstName As String, LastName As String)
        Dim v As New Vendor With {.Name = VendorName}
        v.Save(1, New Address With {.StreetAddress1 = "1 Main St", .ZipCode = "00001"}, New VendorOperation(), New List(Of HoursOfOperation),
               New List(Of VendorOwner) From {New VendorOwner With {.Person = New Person With {.FirstName = FirstName, .LastName = LastName}}},
               Nothing, Nothing, False, False, Nothing)
    End Sub

    Public Function DuplicateVendorName(FirstName As String, LastName As String) As String
        Return VendorOwner.FindDuplicates(FirstName, LastName).Single().VendorName
    End Function

    Public Function DuplicateOwnerID(FirstName As String, LastName As String) As Integer
        Return VendorOwner.FindDuplicates(FirstName, LastName).Single().ID
    End Function

    Public Function OwnerFirstName(ID As Integer) As String
        Return VendorOwner.GetOwner(ID).Person.FirstName
    End Function

    Public Sub SaveAuthorizationWithStep(AuthorizationID As Integer, StepID As Integer)
        VendorAuthorization.UpdateVendorAuthorization(New VendorAuthorization With {.ID = AuthorizationID,
            .VendorAuthorizationSteps = New List(Of VendorAuthorizationStep) From {New VendorAuthorizationStep With {.VendorAuthorizationID = AuthorizationID, .VendorAuthorizationStepID = StepID}}})
    End Sub

    ''' <summary>Finishes the step with a comment, as VendorCheckItemFinishPopup does.</summary>
    Public Sub FinishStep(StepID As Integer, Comment As String)
        Dim [step] = VendorAuthorization.GetVendorAuthorizationStep(StepID)
        [step].Comment = Comment
        [step].IsFinished = True
        VendorAuthorizationStep.UpdateVendorAuthorizationStep([step])
    End Sub

    Public Function FinishedStepComment(AuthorizationID As Integer, StepID As Integer) As String
        Return VendorAuthorization.GetVendorAuthorizationSteps(AuthorizationID).Single(Function(s) s.VendorAuthorizationStepID = StepID AndAlso s.IsFinished).Comment
    End Function

    Public Function UpcInMinimumInventory(UPCID As Integer) As Boolean
        Return UPC.UPCExistsInMinimumInventoryDefinition(UPCID)
    End Function

    Public Sub SaveMinimumInventoryListing(PeerGroupID As Integer, UPCID As Integer)
        Dim inventory As New VendorMinimumInventory With {.PeerGroupID = PeerGroupID,
            .VendorMinimumInventoryDetails = New List(Of VendorMinimumInventoryDetail) From {New VendorMinimumInventoryDetail With {.UPCID = UPCID, .Quantity = 1}}}
        inventory.Save()
    End Sub

    Public Function SaveRepresentative(FirstName As String, LastName As String) As Integer
        Return VendorRepresentative.Save(New VendorRepresentative With {.FirstName = FirstName, .LastName = LastName})
    End Function

    ''' <summary>The representatives as VendorRepresentative's screen lists them.</summary>
    Public Function RepresentativeNames() As String()
        Return DataServicesFactory.GetVendorDataservice().GetAllRepresentatives().Select(Function(r) r.FirstName & " " & r.LastName).ToArray()
    End Function

End Class
