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

    ' b4: formula and grocery suppliers

    Public Function GetFormulaSupplierByID(ID As Integer) As FormulaSupplier Implements IVendorDataService.GetFormulaSupplierByID
        Return Table(Of FormulaSupplier).Find(ID)
    End Function

    Public Function InsertOrUpdateFormulaSupplier(Supplier As FormulaSupplier) As FormulaSupplier Implements IVendorDataService.InsertOrUpdateFormulaSupplier
        Table(Of FormulaSupplier).Save(Supplier)
        Return Supplier
    End Function

    Public Function GetGrocerySupplierByID(ID As Integer) As GrocerySupplier Implements IVendorDataService.GetGrocerySupplierByID
        Return Table(Of GrocerySupplier).Find(ID)
    End Function

    Public Function InsertOrUpdateGrocerySupplier(Supplier As GrocerySupplier) As GrocerySupplier Implements IVendorDataService.InsertOrUpdateGrocerySupplier
        Table(Of GrocerySupplier).Save(Supplier)
        Return Supplier
    End Function

    ' b4: geographic areas
    Public Function GetNumberOfVendorsInGeographicArea(GeographicAreaID As Integer) As Integer Implements IVendorDataService.GetNumberOfVendorsInGeographicArea
        Dim area = Table(Of GeographicArea).Find(GeographicAreaID)
        If area Is Nothing OrElse area.GeographicAreaDefinitions Is Nothing Then Return 0
        Dim zips = area.GeographicAreaDefinitions.Select(Function(d) d.ZipCode).Where(Function(z) z IsNot Nothing).ToList()
        Return Table(Of Vendor).Where(Function(v) v.CurrentPhysicalAddress IsNot Nothing AndAlso zips.Contains(v.CurrentPhysicalAddress.ZipCode)).Count
    End Function

    Public Function SaveGeographicArea(Area As GeographicArea) As GeographicArea Implements IVendorDataService.SaveGeographicArea
        Dim id = Table(Of GeographicArea).Save(Area)
        If Area.GeographicAreaDefinitions IsNot Nothing Then
            For Each d In Area.GeographicAreaDefinitions
                d.GeographicAreaID = id
            Next
        End If
        Return Area
    End Function

End Class
