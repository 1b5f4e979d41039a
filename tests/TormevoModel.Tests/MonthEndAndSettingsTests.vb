<Collection("DataServices")>
Public Class MonthEndAndSettingsTests

    Private ReadOnly m_Client As MonthEndAndSettingsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of MonthEndAndSettingsClient)()
    End Sub

    <Fact>
    Public Sub TwoClosesCloseTwoMonths()
        Assert.Equal("June 2026,July 2026", m_Client.CloseNextMonthTwice(StateAgencyID:=2929, FirstMonth:=#2026-06-15#))
    End Sub

    <Fact>
    Public Sub InventorySearchListsTheWarehousesItems()
        Assert.Equal("Pump 29 1: BP-2901", m_Client.SearchInventory(WarehouseID:=29290))
    End Sub

    <Fact>
    Public Sub TransferMovesTheReservation()
        Assert.Equal("0 1 92901", m_Client.TransferReservedItem(FromWarehouseID:=3001, ToWarehouseID:=3002, FamilyID:=92901))
    End Sub

    <Fact>
    Public Sub ChosenReferenceTableLoadsItsRows()
        Assert.Equal("ID Colorado", m_Client.ChooseReferenceTable("State"))
    End Sub

    <Fact>
    Public Sub SeededHolidayReachesTheCalendarSearch()
        Assert.Contains("2026-12-25 Christmas Day", m_Client.ClinicHolidays(ClinicID:=1))
    End Sub

    <Fact>
    Public Sub ClinicSavedThenMaintainedReadsBackOnce()
        Assert.Equal("Clinic 29 renamed|1", m_Client.SaveAndMaintainClinic("Clinic 29"))
    End Sub

    <Fact>
    Public Sub DeletedAssetLeavesTheLocationsList()
        Assert.Equal("Room 29 B", m_Client.DeleteFirstOfTwoAssets(ClinicID:=2929))
    End Sub

End Class

''' <summary>The model calls of the month-end, inventory, reference table and calendar screens, made in the client's domain.</summary>
Public Class MonthEndAndSettingsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Closes the next month twice as the month-end screen does (the month after the last one closed,
    ''' read by its ID; when none is closed, FirstMonth in place of the screen's month before today, so
    ''' that the months closed are seeded ones whatever today is); answers the closed months.
    ''' </summary>
    Public Function CloseNextMonthTwice(StateAgencyID As Integer, FirstMonth As Date) As String
        For Each _Close In {1, 2}
            Dim lastClosed = MonthEndClose.GetLastClosedMonth(StateAgencyID)
            Dim day = If(lastClosed Is Nothing, FirstMonth, ParticipationMonth.GetParticipationMonth(lastClosed.ParticipationMonthID).StartDate.AddMonths(1))
            Call New MonthEndClose With {.ParticipationMonthID = ParticipationMonth.GetParticipationMonth(day).ID, .StateAgencyID = StateAgencyID, .MonthClosedOnDateTime = Date.Now}.Save()
        Next
        Return String.Join(",", MonthEndClose.GetAllClosedMonths(StateAgencyID).Select(Function(c) ParticipationMonth.GetParticipationMonth(c.ParticipationMonthID).Description))
    End Function

    ''' <summary>Receives a new item into the warehouse, then searches its inventory: "product on-hand: serial numbers".</summary>
    Public Function SearchInventory(WarehouseID As Integer) As String
        Dim pump = NewItem("Pump 29", "BP-2901")
        Call New Warehouse With {.ID = WarehouseID}.TransferIn(pump.ID, 1)
        Dim found = ProductInventorySearchResult.SearchWarehouseInventory(WarehouseID).Single()
        found.GetItems(Nothing)
        Return found.ProductName & " " & found.QuantityOnHand & ": " & String.Join(" ", found.ItemSearchResults.Select(Function(i) i.WICSerialNumber))
    End Function

    ''' <summary>
    ''' Reserves an item for the family at one warehouse and transfers it as the clinic transfer does;
    ''' answers the reserved quantities at both warehouses and the family holding the item.
    ''' </summary>
    Public Function TransferReservedItem(FromWarehouseID As Integer, ToWarehouseID As Integer, FamilyID As Integer) As String
        Dim pump = NewItem("Pump 29 transfer", "BP-2902")
        Dim source As Warehouse = Warehouse.GetWarehouse(FromWarehouseID)
        source.TransferIn(pump.ID, 1)
        source.ReserveItemFromInventory(pump.ID, 1, FamilyID, 0, False)
        source.TransferOut(pump.ID, 1, ToWarehouseID)
        Warehouse.GetWarehouse(ToWarehouseID).TransferIn(pump.ID, 1)
        Dim reserved = Function(ID As Integer) Warehouse.GetWarehouse(ID).ProductInventories.Single(Function(p) p.ProductID = pump.ProductID).QuantityReserved
        Return reserved(FromWarehouseID) & " " & reserved(ToWarehouseID) & " " & InventoryTransaction.GetCurrentlyReservedFamilyID(pump.ID)
    End Function

    ''' <summary>Chooses the table of that name among the editor's reference tables and loads it: "first column, first row's name".</summary>
    Public Function ChooseReferenceTable(TableName As String) As String
        Dim chosen = ReferenceTable.GetReferenceTables().Single(Function(t) t.TableName = TableName)
        Dim records = ReferenceTable.GetRecordsForTable(chosen.TableName)
        Return records.Columns(0).ColumnName & " " & CStr(records.Rows(0)("Name"))
    End Function

    ''' <summary>The clinic's holidays as the master calendar search reads them (from the cache): "yyyy-MM-dd name".</summary>
    Public Function ClinicHolidays(ClinicID As Integer) As List(Of String)
        Return Cache.RetrieveList(Of Holiday)(ClinicID).Select(Function(h) h.HolidayDate.ToString("yyyy-MM-dd") & " " & h.Name).ToList()
    End Function

    ''' <summary>Saves a new clinic as the clinic screen does, renames and saves it again: "name read back|clinics of that ID".</summary>
    Public Function SaveAndMaintainClinic(Name As String) As String
        Dim added As New Clinic With {.ClinicName = Name, .DisplayName = Name, .LocalAgencyID = 1}
        added.Save()
        added.ClinicName = Name & " renamed"
        added.Save()
        Return Clinic.GetClinic(added.ID).ClinicName & "|" & Clinic.GetClinicsByLocalAgencyIDs({1}).Where(Function(c) c.ID = added.ID).Count()
    End Function

    ''' <summary>Saves two assets of the clinic and deletes the first as the asset screen does: the names its list shows then.</summary>
    Public Function DeleteFirstOfTwoAssets(ClinicID As Integer) As String
        Dim assets = {"Room 29 A", "Room 29 B"}.Select(Function(n) New Asset With {.Name = n, .ClinicID = ClinicID, .StartDate = Date.Today}).ToList()
        assets.ForEach(Sub(a) a.SaveAssetDetails())
        assets(0).DeleteAsset()
        Return String.Join(",", New Asset With {.ClinicID = ClinicID}.GetAssets().Select(Function(a) a.Name))
    End Function

    Private Shared Function NewItem(Name As String, SerialNumber As String) As Item
        Dim product As New Product With {.Name = Name, .ProductTypeID = 3, .Active = True}
        product.Save()
        Dim pump As New Item With {.Name = Name, .ProductID = product.ID, .WICSerialNumber = SerialNumber}
        pump.Save()
        Return pump
    End Function

End Class
