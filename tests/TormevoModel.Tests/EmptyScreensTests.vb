<Collection("DataServices")>
Public Class EmptyScreensTests

    Private ReadOnly m_Client As EmptyScreensClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of EmptyScreensClient)()
    End Sub

    <Fact>
    Public Sub ApplicantSaveKeepsTheFamilyWithItsTwoMembers()
        Dim familyID = m_Client.SaveFamilyWithMembers("Applicant", {"Ann", "Ben"})
        Assert.NotEqual(0, familyID)
        Assert.Equal({"Ann Applicant", "Ben Applicant"}, m_Client.MemberNames(familyID))
    End Sub

    <Fact>
    Public Sub QuickSchedulingBooksTheAppointmentsAndRefusesAConflictingBooking()
        Assert.Empty(m_Client.Book(91901, {9.0, 10.0}))
        Assert.Equal(2, m_Client.FutureAppointmentCount(91901))
        Assert.Single(m_Client.Book(91901, {14.0, 9.5}))
        Assert.Equal(2, m_Client.FutureAppointmentCount(91901))
    End Sub

    <Fact>
    Public Sub TransferProductItemMovesTheApprovedItemAndFulfilsTheRequest()
        Assert.Equal("9192|4|1", m_Client.TransferItem(9191, 9192))
    End Sub

    <Fact>
    Public Sub VoidFIRecordsTheVoidAndLeavesTheInstrumentOutOfTheFamilysList()
        Assert.Equal("2|1|3", m_Client.VoidFirstInstrument(91902, 3))
    End Sub

End Class

''' <summary>The model calls of the applicant, quick scheduling, transfer and void screens, made in the client's domain.</summary>
Public Class EmptyScreensClient
    Inherits MarshalByRefObject

    ''' <summary>Saves a new family with a woman and a child of those first names, as the applicant screen does; returns its ID.</summary>
    Public Function SaveFamilyWithMembers(LastName As String, FirstNames As String()) As Integer
        Dim family As New Family With {.ClinicID = 1, .EmailAddress = "applicant@example.org"}
        Dim members As New List(Of Individual) From {
            New Woman With {.FirstName = FirstNames(0), .LastName = LastName, .DateOfBirth = #1990-04-02#, .IsWoman = True},
            New Child With {.FirstName = FirstNames(1), .LastName = LastName, .DateOfBirth = #2025-01-15#, .IsChild = True}}
        Assert.True(family.SaveFamilyAndIndividuals(members))
        Assert.Equal(2, family.LivingIndividuals.Count)
        Return family.ID
    End Function

    Public Function MemberNames(FamilyID As Integer) As String()
        Return Family.GetIndividuals(FamilyID).Select(Function(i) i.FirstName & " " & i.LastName).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>Books one-hour appointments of the family with staff member 919 at clinic 9190 in three days, from those hours; returns the IDs refused.</summary>
    Public Function Book(FamilyID As Integer, FromHours As Double()) As Integer()
        Dim appointments = FromHours.Select(Function(h) New Appointment With {.ClinicID = 9190, .FamilyID = FamilyID, .WICStaffID = 919, .ScheduledDate = Date.Today.AddDays(3),
            .StartDate = Date.Today.AddDays(3), .ScheduledStartTime = TimeSpan.FromHours(h), .ScheduledEndTime = TimeSpan.FromHours(h + 1)}).ToList()
        Return AppointmentModule.AddOrUpdateAppointments(appointments, True, True).ToArray()
    End Function

    Public Function FutureAppointmentCount(FamilyID As Integer) As Integer
        Return AppointmentModule.FindFutureFamilyAppointments(Date.Today, Date.Today.AddDays(30), New List(Of Integer) From {FamilyID}).Count
    End Function

    ''' <summary>
    ''' Puts a stock item in the first warehouse, requests it for the second, approved, and carries the request out;
    ''' answers "the item's warehouse|the request's status|the quantity received".
    ''' </summary>
    Public Function TransferItem(FromWarehouseID As Integer, ToWarehouseID As Integer) As String
        Dim stockItem As New Item With {.Name = "Breast pump", .ProductID = 9193, .WICSerialNumber = "BP-9193", .WarehouseID = FromWarehouseID}
        stockItem.Save()
        Call New Warehouse With {.ID = FromWarehouseID}.TransferIn(stockItem.ID, 1)
        Dim request As New InventoryTransferRequest With {.FromWarehouseID = FromWarehouseID, .ToWarehouseID = ToWarehouseID, .ctInventoryTransferRequestStatusID = 2, .ProductTypeID = 1}
        request.InventoryTransferRequestProducts.Add(New InventoryTransferRequestProduct With {.ProductID = 9193, .QuantityRequested = 1,
            .InventoryTransferRequestItems = New List(Of InventoryTransferRequestItem) From {New InventoryTransferRequestItem With {.ItemID = stockItem.ID, .QuantityApproved = 1}}})
        request.Save()

        InventoryTransferRequest.GetInventoryTransferRequest(request.ID).Transfer()

        Dim transferred = InventoryTransferRequest.GetInventoryTransferRequest(request.ID)
        Return Item.GetItem(stockItem.ID).WarehouseID & "|" & transferred.ctInventoryTransferRequestStatusID & "|" &
            transferred.InventoryTransferRequestProducts(0).InventoryTransferRequestItems(0).QuantityReceived
    End Function

    ''' <summary>
    ''' Issues two food instruments to the family and voids the first for the reason; answers "instruments before|after|the
    ''' reason of the void recorded".
    ''' </summary>
    Public Function VoidFirstInstrument(FamilyID As Integer, VoidReasonID As Integer) As String
        FoodIssuance.SaveOrUpdateFoodInstrumentsList(New List(Of FoodInstrument) From {
            New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 1, .SerialNumber = 919021, .ExpirationDate = Date.Today.AddDays(20)},
            New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 1, .SerialNumber = 919022, .ExpirationDate = Date.Today.AddDays(20)}})
        Dim issued = FoodIssuance.GetFoodInstrumentsByFamily(FamilyID, False)
        Assert.True(FoodIssuance.VoidSelectedFoodInstruments(1, New List(Of Integer) From {issued(0).ID}, VoidReasonID, Date.Today))
        Return issued.Count & "|" & FoodIssuance.GetFoodInstrumentsByFamily(FamilyID, False).Count & "|" & FoodIssuance.GetFoodInstrumentVoid(issued(0).ID).lkFIVoidReasonID
    End Function

End Class
