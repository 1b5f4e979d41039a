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
    Public Sub TerminationWithASeededReasonIsListedUnderAuthorizationAndOpens()
        Assert.Equal("Authorization True", m_Client.TerminationHistory())
    End Sub

    <Fact>
    Public Sub LetterFromANewTemplateOfTheSeededTypeIsListedAndOpensItsPdf()
        Assert.Equal("Communication %PDF", m_Client.LetterHistory())
    End Sub

    <Fact>
    Public Sub RiskAnalysisOpensAnInvestigationThatTakesAComplianceBuyAndAllAreListed()
        Assert.Equal("True True/Application False|Investigation True|Purchase True|Risk True", m_Client.RiskAnalysisHistory())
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
    ''' A new vendor terminated as VendorTerminate saves it, with the first active reason the page offers (Configuration's
    ''' VendorTerminationReasons): the group of its event in the "All" history and whether the termination it opens has that reason.
    ''' </summary>
    Public Function TerminationHistory() As String
        Dim id = SaveVendor("Terminated Market ")
        Dim reason = Configuration.Current.VendorTerminationReasons.First(Function(_R) _R.IsActive)
        VendorTermination.AddOrUpdateVendorTermination(New VendorTermination With {.VendorID = id, .lkVendorTerminationReasonID = reason.ID, .EffectiveTerminationDate = Date.Today}, False)
        Dim terminated = History(id).Single(Function(_E) _E.EventType = VendorEventType.Termination)
        Return terminated.EventTypeString & " " & (VendorTermination.GetVendorTermination(terminated.ID).lkVendorTerminationReasonID = reason.ID)
    End Function

    ''' <summary>
    ''' A template of the seeded type made as VendorCommunicationTemplates' upload makes it (the Word file, then the template),
    ''' found among that type's templates (what Notify Vendor offers and the upload's duplicate-name check reads), then printed to
    ''' a new vendor as VendorCommunicationIndividualPopup prints it: its event's group in the "All" history and the start of the
    ''' PDF the event opens.
    ''' </summary>
    Public Function LetterHistory() As String
        Dim name = "Notice " & Guid.NewGuid().ToString()
        DataServicesFactory.GetDocumentGenerationDataService().UploadWordTemplate(DocumentGenerationOperationsClient.WordDocument({"Dear vendor,"}), name & ".docx")
        VendorCommunication.AddOrUpdateVendorCommunicationTemplate(New VendorCommunicationTemplate With {.Name = name, .Description = "Notice", .Location = name & ".docx",
            .ctVendorCommunicationTemplateTypeID = Configuration.Current.CommunicationTemplateTypes.First().ID, .IsActive = True, .PrintOnly = False})
        Dim template = VendorCommunication.GetCommunicationTemplatesByType(CommunicationTemplateType.Individual).Single(Function(_T) _T.Name.ToUpper().Trim() = name.ToUpper())
        Dim id = SaveVendor("Notified Market ")
        VendorCommunication.PrintVendorCommunication(template, New LetterPayload With {.VendorID = id}, "Notice", True)
        Dim sent = History(id).Single(Function(_E) _E.EventType = VendorEventType.CommunicationTracking)
        Return sent.EventTypeString & " " & Text.Encoding.ASCII.GetString(VendorCommunication.GetArchivePDFFile(sent.ID), 0, 4)
    End Function

    ''' <summary>
    ''' VendorRiskAnalysis on a new vendor of the state with the seeded settings: whether an FI type enables Run, Run, Save and
    ''' Create Investigations for the vendor; a compliance buy made as ComplianceBuy makes it (in the vendor's open investigation);
    ''' whether a second Run shows the vendor under investigation (not offered again); then the "All" history: each event's
    ''' group and whether it opens its record (the analysis with its settings, the investigation holding the buy, the buy).
    ''' </summary>
    Public Function RiskAnalysisHistory() As String
        Dim id = SaveVendor("Analysed Market ")
        Dim settings = VendorRiskAnalysis.GetRiskSettings(Nothing, "TIP: {0}")
        Dim filter As New VendorHighRiskAnalysisFilter With {.StateID = 1, .StartDate = Date.Today.AddMonths(-1), .EndDate = Date.Today, .Settings = settings,
            .FoodInstrumentTypeIDs = VendorRiskAnalysis.GetCurrentFITypeSettings().VendorRiskAnalysisFISettingsToFoodInstrumentTypes.Select(Function(_T) _T.FoodInstrumentTypeID).ToList(),
            .ExcludeVendorStatusIDs = New List(Of Integer) From {8}}
        Dim analysis As New VendorRiskAnalysis With {.AnalysisDate = Date.Today, .VendorRiskAnalysisSettingsID = settings.ID, .VendorToVendorRiskAnalysis = VendorRiskAnalysis.RunAnalysis(filter)}
        analysis.SaveRiskAnalysis()
        analysis.CreateInvestigations(New List(Of Integer) From {id})
        Dim buy As New ComplianceBuy With {.VendorID = id, .BuyDate = Date.Today, .InvestigationID = Investigation.GetExistingOpenInvestigation(id).ID, .ComplianceBuyDetails = New List(Of ComplianceBuyDetail)}
        buy.Save()

        Dim opens = Function(_E As VendorEvent) _E.EventTypeString & " " & If(_E.EventType = VendorEventType.VendorRiskAnalysis,
            VendorRiskAnalysis.GetRiskSettings(VendorRiskAnalysis.GetVendorRiskAnalysisByID(_E.ID).VendorRiskAnalysisSettingsID, "TIP: {0}") IsNot Nothing,
            If(_E.EventType = VendorEventType.Investigation, Investigation.GetInvestigation(_E.ID).ComplianceBuys.Any(Function(_B) _B.ID = buy.ID),
               _E.EventType = VendorEventType.ComplianceBuy AndAlso _E.ID = buy.ID))
        Return (filter.FoodInstrumentTypeIDs.Count > 0) & " " & VendorRiskAnalysis.RunAnalysis(filter).Single(Function(_R) _R.VendorID = id).UnderInvestigation & "/" &
               String.Join("|", History(id).Select(opens).OrderBy(Function(_T) _T))
    End Function

    ''' <summary>A new vendor of the seeded local agency, saved as the vendor screen saves it; returns its ID.</summary>
    Private Shared Function SaveVendor(Name As String) As Integer
        Dim saved As New Vendor With {.Name = Name & Guid.NewGuid().ToString(), .LocalAgencyID = 1}
        saved.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                   New List(Of VendorOperationToState), False, False, New List(Of AssessmentAnswer))
        Return saved.ID
    End Function

    ''' <summary>The vendor's history as the folder loads it on "All" (VendorFolder.vb:694, the year to today).</summary>
    Private Shared Function History(VendorID As Integer) As List(Of VendorEvent)
        Return Vendor.GetVendor(VendorID).GetVendorEventHistory(Nothing, DateAdd(DateInterval.Year, -1, Date.Today), Date.Today)
    End Function

    ''' <summary>A printed letter's recipient, as VendorCommunicationIndividualPopup's payload gives it.</summary>
    Private Class LetterPayload
        Implements IVendorCommunicationPayload
        Public Property VendorID As Integer Implements IVendorCommunicationPayload.VendorID
        Public ReadOnly Property Name As String = "Notified Market" Implements IVendorCommunicationPayload.Name
        Public ReadOnly Property Address As String Implements IVendorCommunicationPayload.Address
        Public ReadOnly Property DeliveryType As CommunicationDeliveryType = CommunicationDeliveryType.Mail Implements IVendorCommunicationPayload.DeliveryType
        Public ReadOnly Property DataDictionary As Dictionary(Of String, String) Implements IVendorCommunicationPayload.DataDictionary
        Public ReadOnly Property Attachments As Dictionary(Of String, Byte()) Implements IVendorCommunicationPayload.Attachments
    End Class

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
