''' <summary>
''' Stand-in for the vendor service: vendors, their suppliers, baskets, investigations, WIC IDs and
''' training registrations, and inventory audit report files, kept in the store; vendors sent to the
''' EBT system are recorded there.
''' </summary>
Public Class VendorService
    Implements IVendorDataService

    Public Function GetInventoryAuditReportContentById(ID As Integer) As Byte() Implements IVendorDataService.GetInventoryAuditReportContentById
        Dim content As Byte() = Nothing
        InventoryAuditReports.TryGetValue(ID, content)
        Return content
    End Function

    Public Function GetVendor(ID As Integer) As Vendor Implements IVendorDataService.GetVendor
        Return Table(Of Vendor).Find(ID)
    End Function

    Public Function SearchVendorByID(VendorWicId As String, UseLike As Boolean) As List(Of Vendor) Implements IVendorDataService.SearchVendorByID
        Return Table(Of Vendor).Where(Function(v) v.WicId IsNot Nothing AndAlso If(UseLike, v.WicId.Contains(VendorWicId), v.WicId = VendorWicId))
    End Function

    Public Function GetVendorParentAll() As List(Of VendorParent) Implements IVendorDataService.GetVendorParentAll
        Return Table(Of VendorParent).All()
    End Function

    Public Function GetAllRepresentatives() As List(Of VendorRepresentative) Implements IVendorDataService.GetAllRepresentatives
        Return Table(Of VendorRepresentative).All()
    End Function

    Public Sub CreateOrUpdateVendorInEBT(Request As EBTUpdateVendorRequest) Implements IVendorDataService.CreateOrUpdateVendorInEBT
        If Table(Of Vendor).Find(Request.VendorID) Is Nothing Then Throw New FaultException("No vendor " & Request.VendorID & ".")
        EBTVendors(Request.VendorID) = Date.Now
    End Sub

    Public Function GetAllFoodBaskets() As List(Of FoodBasket) Implements IVendorDataService.GetAllFoodBaskets
        Return Table(Of FoodBasket).All()
    End Function

    Public Function GetAllFoodBasketDetailsByFoodBasket(FoodBasketID As Integer) As List(Of FoodBasketDetail) Implements IVendorDataService.GetAllFoodBasketDetailsByFoodBasket
        Return Table(Of FoodBasketDetail).Where(Function(d) d.FoodBasketID = FoodBasketID)
    End Function

    Public Function GetInvestigation(ID As Integer) As Investigation Implements IVendorDataService.GetInvestigation
        Return Table(Of Investigation).Find(ID)
    End Function

    Public Function GetVendorViolationsByInvestigation(InvestigationID As Integer) As List(Of VendorViolation) Implements IVendorDataService.GetVendorViolationsByInvestigation
        Throw Lacks("VendorViolation.InvestigationID")
    End Function

    Public Function GetAllFormulaSuppliers() As List(Of FormulaSupplier) Implements IVendorDataService.GetAllFormulaSuppliers
        Return Table(Of FormulaSupplier).All()
    End Function

    Public Function GetAllGrocerySuppliers() As List(Of GrocerySupplier) Implements IVendorDataService.GetAllGrocerySuppliers
        Return Table(Of GrocerySupplier).All()
    End Function

    Public Function GetAllGeographicArea() As List(Of GeographicArea) Implements IVendorDataService.GetAllGeographicArea
        Return Table(Of GeographicArea).All()
    End Function

    Public Function GetVendorWicIdHistory(VendorID As Integer, FromDate As Date?, ToDate As Date?) As List(Of VendorWICIdHistory) Implements IVendorDataService.GetVendorWicIdHistory
        Return Table(Of VendorWICIdHistory).Where(Function(h) h.VendorID = VendorID AndAlso
                                                              (Not FromDate.HasValue OrElse h.CreatedDate >= FromDate.Value) AndAlso
                                                              (Not ToDate.HasValue OrElse h.CreatedDate <= ToDate.Value))
    End Function

    Public Function GetVendorWicIdHistoryByWicID(WicID As String) As VendorWICIdHistory Implements IVendorDataService.GetVendorWicIdHistoryByWicID
        Return Table(Of VendorWICIdHistory).Where(Function(h) h.VendorWICId = WicID).LastOrDefault()
    End Function

    ''' <summary>
    ''' The vendors' registrations (VendorTrainingEventHistory) joined with their training events
    ''' (StaffEvent) and vendors; the model keeps no status on a registration, so Status is only
    ''' "Attended" or "Registered" and can't be searched by.
    ''' </summary>
    Public Function SearchVendorTrainingHistory(Criteria As VendorTrainingHistorySearchCriteria) As List(Of VendorTrainingHistorySearchResult) Implements IVendorDataService.SearchVendorTrainingHistory
        If Criteria.Status.HasValue Then Throw Lacks("status on VendorTrainingEventHistory")
        Dim c = Criteria
        Return (From history In Table(Of VendorTrainingEventHistory).All()
                Let training = Table(Of StaffEvent).Find(history.StaffEventID), vendor = Table(Of Vendor).Find(history.VendorID)
                Where training IsNot Nothing AndAlso vendor IsNot Nothing AndAlso
                      (Not c.StartEventDate.HasValue OrElse training.ScheduledDate >= c.StartEventDate.Value) AndAlso
                      (Not c.EndEventDate.HasValue OrElse training.ScheduledDate <= c.EndEventDate.Value) AndAlso
                      (c.VendorLocalAgencyIDs Is Nothing OrElse c.VendorLocalAgencyIDs.Contains(vendor.LocalAgencyID)) AndAlso
                      (Not c.EventTypeID.HasValue OrElse training.ctTrainingEventTypeID = c.EventTypeID.Value) AndAlso
                      (Not c.TrainerID.HasValue OrElse (training.StaffEventStaffs IsNot Nothing AndAlso training.StaffEventStaffs.Any(Function(s) s.WICStaffID = c.TrainerID.Value))) AndAlso
                      (c.VendorWICID Is Nothing OrElse vendor.WicId = c.VendorWICID) AndAlso
                      (c.VendorName Is Nothing OrElse (vendor.Name IsNot Nothing AndAlso vendor.Name.IndexOf(c.VendorName, StringComparison.OrdinalIgnoreCase) >= 0)) AndAlso
                      (Not c.VendorCorporationID.HasValue OrElse (vendor.VendorParent IsNot Nothing AndAlso vendor.VendorParent.ID = c.VendorCorporationID.Value))
                Order By training.ScheduledDate
                Select New VendorTrainingHistorySearchResult With {
                    .TrainingEventDate = training.ScheduledDate,
                    .TrainingEventTitle = training.Title,
                    .TrainingEventType = training.ctTrainingEventType?.Name,
                    .Trainer = If(training.StaffEventStaffs Is Nothing, Nothing, String.Join(", ", training.StaffEventStaffs.Select(Function(s) s.WICStaff?.Name))),
                    .VendorWICID = vendor.WicId,
                    .VendorName = vendor.Name,
                    .VendorLocalAgency = Table(Of LocalAgency).Find(vendor.LocalAgencyID)?.DisplayName,
                    .VendorCorporation = vendor.VendorParent?.Name,
                    .Status = If(history.Attended, "Attended", If(history.Registered, "Registered", Nothing))}).ToList()
    End Function

    ' b2: case files
    Public Function SaveCaseFile(CaseFile As CaseFile) As CaseFile Implements IVendorDataService.SaveCaseFile
        If CaseFile.CaseFileNumber = 0 Then CaseFile.CaseFileNumber = Table(Of CaseFile).All().Select(Function(c) c.CaseFileNumber).DefaultIfEmpty(0).Max() + 1
        Table(Of CaseFile).Save(CaseFile)
        Return CaseFile
    End Function

    Public Function GetCaseFile(ID As Integer) As CaseFile Implements IVendorDataService.GetCaseFile
        Dim caseFile As CaseFile = Table(Of CaseFile).Find(ID)
        If caseFile Is Nothing Then Return Nothing
        caseFile.CaseInvestigations = Table(Of CaseInvestigation).Where(Function(i) i.CaseFileID = ID)
        caseFile.CaseSanctions = Table(Of CaseSanction).Where(Function(s) s.CaseFileID = ID)
        If caseFile.AppUserID.HasValue Then caseFile.AppUser = Table(Of AppUser).Find(caseFile.AppUserID.Value)
        Return caseFile
    End Function

    Public Function GetCaseFiles(CaseFileNumber As Integer?, OpenedOn As Date?, IsClosed As Boolean?, WICID As Integer?, AppUserID As Integer?) As List(Of CaseFile) Implements IVendorDataService.GetCaseFiles
        Return Table(Of CaseFile).Where(Function(c) (Not CaseFileNumber.HasValue OrElse c.CaseFileNumber = CaseFileNumber.Value) AndAlso
            (Not OpenedOn.HasValue OrElse c.DateOpened.Date = OpenedOn.Value.Date) AndAlso
            (Not IsClosed.HasValue OrElse IsClosed.Value = c.DateClosed.HasValue) AndAlso
            (Not WICID.HasValue OrElse c.WICID = WICID.Value) AndAlso
            (Not AppUserID.HasValue OrElse c.AppUserID = AppUserID.Value)).Select(Function(c) GetCaseFile(c.ID)).ToList()
    End Function

    Public Function SaveCaseInvestigation(CaseInvestigation As CaseInvestigation) As Integer Implements IVendorDataService.SaveCaseInvestigation
        Return Table(Of CaseInvestigation).Save(CaseInvestigation)
    End Function

    Public Function SaveCaseSanction(CaseSanction As CaseSanction) As Integer Implements IVendorDataService.SaveCaseSanction
        Return Table(Of CaseSanction).Save(CaseSanction)
    End Function

    Public Function SaveCaseFairHearing(CaseFairHearing As CaseFairHearing) As Integer Implements IVendorDataService.SaveCaseFairHearing
        Return Table(Of CaseFairHearing).Save(CaseFairHearing)
    End Function

    Public Function GetCaseInvestigators(CaseInvestigationID As Integer) As List(Of CaseInvestigator) Implements IVendorDataService.GetCaseInvestigators
        Return Table(Of CaseInvestigator).Where(Function(i) i.CaseInvestigationID = CaseInvestigationID)
    End Function

    Public Sub DeleteCorporateBankInfo(ID As Integer) Implements IVendorDataService.DeleteCorporateBankInfo
        Table(Of CorporateBankInfo).Remove(ID)
    End Sub

    Public Function SaveCaseInvestigator(CaseInvestigator As CaseInvestigator) As Integer Implements IVendorDataService.SaveCaseInvestigator
        Return Table(Of CaseInvestigator).Save(CaseInvestigator)
    End Function

    Public Sub DeleteCaseInvestigators(CaseInvestigationID As Integer) Implements IVendorDataService.DeleteCaseInvestigators
        Table(Of CaseInvestigator).Where(Function(i) i.CaseInvestigationID = CaseInvestigationID).ForEach(Sub(i) Table(Of CaseInvestigator).Remove(i.ID))
    End Sub

End Class
