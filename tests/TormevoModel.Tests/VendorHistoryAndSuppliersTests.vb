<Collection("DataServices")>
Public Class VendorHistoryAndSuppliersTests

    Private ReadOnly m_Client As VendorHistoryAndSuppliersClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorHistoryAndSuppliersClient)()
    End Sub

    <Fact>
    Public Sub AllHistoryListsEventsOfEveryType()
        Assert.Equal("Application|Banking/Payment Info", m_Client.AllHistory())
    End Sub

    <Fact>
    Public Sub HistoryListsTheVendorsVisitAndBuyByTheirRecordsIDs()
        Assert.Equal("Application False|Monitoring True|Purchase True/Monitoring True", m_Client.VisitAndBuyHistory())
    End Sub

    <Fact>
    Public Sub SupplierListsAreReadAndASupplierAdded()
        Assert.Equal("Valley Formula Distributors True, Other Source True|Northside Grocery Wholesale True, Other Source True|formula added|grocery added", m_Client.ReadAndAddSuppliers())
    End Sub

End Class

''' <summary>The model calls of the vendor folder's history and the vendor screen's supplier lists, made in the client's domain.</summary>
Public Class VendorHistoryAndSuppliersClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A new vendor saved as the vendor screen saves it, then its bank information as VendorBankInformation.SaveBankInfo
    ''' saves it; the types of the vendor's history as the folder loads it on "All" (VendorFolder.vb:694, the year to today).
    ''' </summary>
    Public Function AllHistory() As String
        Dim saved As New Vendor With {.Name = "History Market " & Guid.NewGuid().ToString()}
        saved.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                   New List(Of VendorOperationToState), False, False, New List(Of AssessmentAnswer))
        Dim bankInfo As New VendorBankInfo With {.VendorID = saved.ID, .BankName = "First Bank", .BankAccountNumber = "12345", .BankRoutingNumber = 11000015}
        bankInfo.InsertOrUpdateVendorBankInfo()

        Dim history = Vendor.GetVendor(saved.ID).GetVendorEventHistory(Nothing, DateAdd(DateInterval.Year, -1, Date.Today), Date.Today)
        Return String.Join("|", history.Select(Function(_E) _E.EventTypeString).OrderBy(Function(_T) _T))
    End Function

    ''' <summary>
    ''' A new vendor's monitoring visit and compliance buy saved as VendorMonitoringVisit and ComplianceBuy save them; the vendor's
    ''' history as the folder loads it on "All" (VendorFolder.vb:694), then on "Monitoring": each event's group, which the folder attaches
    ''' its handlers by, and whether its ID is that of the record it opens (VendorEvent.OnNavigate).
    ''' </summary>
    Public Function VisitAndBuyHistory() As String
        Dim saved As New Vendor With {.Name = "Visited Market " & Guid.NewGuid().ToString()}
        saved.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                   New List(Of VendorOperationToState), False, False, New List(Of AssessmentAnswer))
        Dim visit As New MonitoringVisit With {.VendorID = saved.ID, .DateOfVisit = Date.Today}
        visit.Save()
        Dim buy As New ComplianceBuy With {.VendorID = saved.ID, .BuyDate = Date.Today, .ComplianceBuyDetails = New List(Of ComplianceBuyDetail)}
        buy.Save()

        Dim opens = Function(_E As VendorEvent) _E.EventTypeString & " " & (_E.ID = If(_E.EventType = VendorEventType.MonitoringVisit, visit.ID, If(_E.EventType = VendorEventType.ComplianceBuy, buy.ID, -1)))
        Dim stored = Vendor.GetVendor(saved.ID)
        Return String.Join("|", stored.GetVendorEventHistory(Nothing, DateAdd(DateInterval.Year, -1, Date.Today), Date.Today).Select(opens).OrderBy(Function(_T) _T)) & "/" &
               String.Join("|", stored.GetVendorEventHistory(VendorEventType.Monitoring, DateAdd(DateInterval.Year, -1, Date.Today), Date.Today).Select(opens))
    End Function

    ''' <summary>
    ''' The supplier lists as the vendor screen reads them (Vendor.GetAllFormulaSupplier/GetAllGrocerySupplier: whether each
    ''' seeded supplier is listed), then a supplier of each kind added as the supplier popup's Save adds it and the lists
    ''' read again as the popup's reload does.
    ''' </summary>
    Public Function ReadAndAddSuppliers() As String
        Dim formulaNames = FormulaSupplier.GetAllFormulaSuppliers().Select(Function(_S) _S.Name).ToList()
        Dim groceryNames = GrocerySupplier.GetAllGrocerySuppliers().Select(Function(_S) _S.Name).ToList()

        Dim formula = FormulaSupplier.InsertOrUpdateFormulaSupplier(New FormulaSupplier With {.Name = "Formula " & Guid.NewGuid().ToString(), .OfficeEmailAddress = "orders@example.org"})
        Dim grocery = GrocerySupplier.InsertOrUpdateGrocerySupplier(New GrocerySupplier With {.Name = "Grocery " & Guid.NewGuid().ToString()})

        Return String.Join("|",
                           String.Join(", ", {"Valley Formula Distributors", "Other Source"}.Select(Function(_N) _N & " " & formulaNames.Contains(_N))),
                           String.Join(", ", {"Northside Grocery Wholesale", "Other Source"}.Select(Function(_N) _N & " " & groceryNames.Contains(_N))),
                           If(FormulaSupplier.GetAllFormulaSuppliers().Any(Function(_S) _S.ID = formula.ID AndAlso _S.ID <> 0 AndAlso _S.Name = formula.Name), "formula added", "formula missing"),
                           If(GrocerySupplier.GetAllGrocerySuppliers().Any(Function(_S) _S.ID = grocery.ID AndAlso _S.ID <> 0 AndAlso _S.Name = grocery.Name), "grocery added", "grocery missing"))
    End Function

End Class
