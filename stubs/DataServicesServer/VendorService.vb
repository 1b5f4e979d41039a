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

    ''' <summary>The vendor with its operation and authorizations as last saved (each is also saved on its own), each authorization with its status.</summary>
    Public Function GetVendor(ID As Integer) As Vendor Implements IVendorDataService.GetVendor
        Dim vendor = Table(Of Vendor).Find(ID)
        If vendor Is Nothing Then Return Nothing
        If vendor.CurrentVendorOperation IsNot Nothing Then vendor.CurrentVendorOperation = If(Table(Of VendorOperation).Find(vendor.CurrentVendorOperation.ID), vendor.CurrentVendorOperation)
        vendor.CurrentVendorAuthorization = StoredAuthorization(vendor.CurrentVendorAuthorization)
        vendor.ReauthorizationVendorAuthorization = StoredAuthorization(vendor.ReauthorizationVendorAuthorization)
        Return vendor
    End Function

    ''' <summary>The authorization as last saved, its status filled from the status table; Nothing for none.</summary>
    Private Shared Function StoredAuthorization(Authorization As VendorAuthorization) As VendorAuthorization
        If Authorization Is Nothing Then Return Nothing
        Dim stored = If(Table(Of VendorAuthorization).Find(Authorization.ID), Authorization)
        stored.VendorAuthorizationStatus = LookupTable(Of Lookup.VendorAuthorizationStatus).Find(stored.VendorAuthorizationStatusID)
        Return stored
    End Function

    ''' <summary>
    ''' The checklist of a new authorization: a step for each active system-defined step, then each active user-defined one;
    ''' not finished, except a system step that the authorization came with finished (as UpdateVendorAuthorizationStep gives it).
    ''' </summary>
    Private Shared Function NewChecklist(VendorAuthorizationID As Integer, Given As List(Of VendorAuthorizationStep)) As List(Of VendorAuthorizationStep)
        Dim lastStepID = Table(Of VendorAuthorization).All().Where(Function(a) a.VendorAuthorizationSteps IsNot Nothing).SelectMany(Function(a) a.VendorAuthorizationSteps).Select(Function(s) s.VendorAuthorizationStepID).DefaultIfEmpty(0).Max()
        Dim steps = LookupTable(Of Lookup.SystemDefinedVendorAuthorizationStep).All().Where(Function(s) s.IsActive).
            Select(Function(s) New VendorAuthorizationStep With {.SystemDefinedVendorAuthorizationStepID = s.ID, .SystemDefinedVendorAuthorizationStep = s}).
            Concat(LookupTable(Of Lookup.UserDefinedVendorAuthorizationStep).All().Where(Function(s) s.IsActive).
            Select(Function(s) New VendorAuthorizationStep With {.UserDefinedVendorAuthorizationStep = s})).ToList()
        For Each [step] In steps
            lastStepID += 1
            [step].VendorAuthorizationStepID = lastStepID
            [step].VendorAuthorizationID = VendorAuthorizationID
            Dim finished = Given?.FirstOrDefault(Function(g) g.IsFinished AndAlso g.SystemDefinedVendorAuthorizationStepID.HasValue AndAlso g.SystemDefinedVendorAuthorizationStepID = [step].SystemDefinedVendorAuthorizationStepID.GetValueOrDefault())
            If finished IsNot Nothing Then [step].IsFinished = True : [step].CompletedDatetime = finished.CompletedDatetime : [step].Comment = finished.Comment
        Next
        Return steps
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
        Return Table(Of VendorViolation).Where(Function(v) v.InvestigationID.GetValueOrDefault() = InvestigationID)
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
        Dim c = Criteria
        Return (From history In Table(Of VendorTrainingEventHistory).All()
                Let training = Table(Of StaffEvent).Find(history.StaffEventID), vendor = Table(Of Vendor).Find(history.VendorID)
                Where training IsNot Nothing AndAlso vendor IsNot Nothing AndAlso
                      (Not c.StartEventDate.HasValue OrElse training.ScheduledDate >= c.StartEventDate.Value) AndAlso
                      (Not c.EndEventDate.HasValue OrElse training.ScheduledDate <= c.EndEventDate.Value) AndAlso
                      (c.VendorLocalAgencyIDs Is Nothing OrElse c.VendorLocalAgencyIDs.Contains(vendor.LocalAgencyID.GetValueOrDefault())) AndAlso
                      (Not c.EventTypeID.HasValue OrElse training.ctTrainingEventTypeID = c.EventTypeID.Value) AndAlso
                      (Not c.TrainerID.HasValue OrElse (training.StaffEventStaffs IsNot Nothing AndAlso training.StaffEventStaffs.Any(Function(s) s.WICStaffID = c.TrainerID.Value))) AndAlso
                      (c.VendorWICID Is Nothing OrElse vendor.WicId = c.VendorWICID) AndAlso
                      (c.VendorName Is Nothing OrElse (vendor.Name IsNot Nothing AndAlso vendor.Name.IndexOf(c.VendorName, StringComparison.OrdinalIgnoreCase) >= 0)) AndAlso
                      (Not c.VendorCorporationID.HasValue OrElse (vendor.VendorParent IsNot Nothing AndAlso vendor.VendorParent.ID = c.VendorCorporationID.Value)) AndAlso
                      (Not c.Status.HasValue OrElse (c.Status.Value = VendorTrainingHistoryStatus.Attended AndAlso history.Attended) OrElse
                       (c.Status.Value = VendorTrainingHistoryStatus.Registered AndAlso history.Registered AndAlso Not history.Attended) OrElse
                       (c.Status.Value = VendorTrainingHistoryStatus.Cancelled AndAlso Not history.Registered AndAlso Not history.Attended))
                Order By training.ScheduledDate
                Select New VendorTrainingHistorySearchResult With {
                    .TrainingEventDate = training.ScheduledDate,
                    .TrainingEventTitle = training.Title,
                    .TrainingEventType = training.ctTrainingEventType?.Name,
                    .Trainer = If(training.StaffEventStaffs Is Nothing, Nothing, String.Join(", ", training.StaffEventStaffs.Select(Function(s) s.WICStaff?.Name))),
                    .VendorWICID = vendor.WicId,
                    .VendorName = vendor.Name,
                    .VendorLocalAgency = Table(Of LocalAgency).Find(vendor.LocalAgencyID.GetValueOrDefault())?.DisplayName,
                    .VendorCorporation = vendor.VendorParent?.Name,
                    .Status = If(history.Attended, "Attended", If(history.Registered, "Registered", Nothing))}).ToList()
    End Function

    ' Case files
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
            (Not AppUserID.HasValue OrElse c.AppUserID.GetValueOrDefault() = AppUserID.Value)).Select(Function(c) GetCaseFile(c.ID)).ToList()
    End Function

    Public Function SaveCaseInvestigation(CaseInvestigation As CaseInvestigation) As Integer Implements IVendorDataService.SaveCaseInvestigation
        ' Kept with its reason, which a read of the case file carries (Case Fair Hearing shows its name).
        CaseInvestigation.CaseInvestigationReason = LookupTable(Of Lookup.CaseInvestigationReason).Find(CaseInvestigation.ctCaseInvestigationReasonID)
        Return Table(Of CaseInvestigation).Save(CaseInvestigation)
    End Function

    ''' <summary>
    ''' Keeps the case sanction; a new one with a claim opens the participant collection (Sanction) that Participant
    ''' Collections lists: the claim amount owed by the case file's family, due on the claim's due date.
    ''' </summary>
    Public Function SaveCaseSanction(CaseSanction As CaseSanction) As Integer Implements IVendorDataService.SaveCaseSanction
        Dim isNew As Boolean = CaseSanction.ID = 0
        Dim id = Table(Of CaseSanction).Save(CaseSanction)
        If isNew AndAlso CaseSanction.TotalClaimAmount.HasValue Then
            Dim caseFile = Table(Of CaseFile).Find(CaseSanction.CaseFileID)
            Dim family = If(caseFile Is Nothing, Nothing, Table(Of Family).Where(Function(f) f.WicId = CStr(caseFile.WICID)).FirstOrDefault())
            Table(Of Sanction).Save(New Sanction With {.CaseNumber = caseFile?.CaseFileNumber.ToString(), .Name = family?.ParentGuardian1?.FullName, .DueDate = CaseSanction.ClaimDueDate.GetValueOrDefault(),
                                                       .InitialAmount = CaseSanction.TotalClaimAmount.Value, .BalanceDue = CaseSanction.TotalClaimAmount.Value})
        End If
        Return id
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

    Public Function GetVendorBySNAPID(SNAPID As String) As Vendor Implements IVendorDataService.GetVendorBySNAPID
        Return Table(Of Vendor).Where(Function(v) v.VendorSNAPId = SNAPID).FirstOrDefault()
    End Function

    Public Function GetVendorLocalAgencies() As List(Of LocalAgency) Implements IVendorDataService.GetVendorLocalAgencies
        Return Table(Of LocalAgency).All()
    End Function

    Public Function SearchVendors(Filter As VendorSearchFilter) As List(Of VendorSearchResult) Implements IVendorDataService.SearchVendors
        Return FindVendors(Filter).Skip(Math.Max(Filter.StartRow - 1, 0)).Take(If(Filter.RecordsPerPage > 0, Filter.RecordsPerPage, Integer.MaxValue)).ToList()
    End Function

    Public Function GetSearchVendorCount(Filter As VendorSearchFilter) As Integer Implements IVendorDataService.GetSearchVendorCount
        Return FindVendors(Filter).Count
    End Function

    Public Sub UpdateVendorCommentThreadID(VendorID As Integer, CommentThreadID As Integer?) Implements IVendorDataService.UpdateVendorCommentThreadID
        Dim v = Table(Of Vendor).Find(VendorID)
        If v Is Nothing Then Throw New FaultException("No vendor " & VendorID & ".")
        v.CommentThreadID = CommentThreadID
    End Sub

    Public Function FindDuplicateVendors(PhysicalAddress As Address, VendorID As Integer) As List(Of Vendor) Implements IVendorDataService.FindDuplicateVendors
        If PhysicalAddress Is Nothing Then Return New List(Of Vendor)
        Return Table(Of Vendor).Where(Function(v) v.ID <> VendorID AndAlso v.CurrentPhysicalAddress IsNot Nothing AndAlso
                                                  String.Equals(v.CurrentPhysicalAddress.StreetAddress1, PhysicalAddress.StreetAddress1, StringComparison.OrdinalIgnoreCase) AndAlso
                                                  v.CurrentPhysicalAddress.ZipCode = PhysicalAddress.ZipCode)
    End Function

    Public Function GetHoursOfOperation(VendorOperationID As Integer) As List(Of HoursOfOperation) Implements IVendorDataService.GetHoursOfOperation
        Return Table(Of HoursOfOperation).Where(Function(h) h.VendorOperationID = VendorOperationID)
    End Function

    Public Sub SetVendorHighRisk(VendorID As Integer, IsHighRisk As Boolean) Implements IVendorDataService.SetVendorHighRisk
        Dim v = Table(Of Vendor).Find(VendorID)
        If v Is Nothing Then Throw New FaultException("No vendor " & VendorID & ".")
        v.IsHighRisk = IsHighRisk
    End Sub

    Public Function SaveVendor(Vendor As Vendor, HoursOfOperations As List(Of HoursOfOperation)) As Vendor Implements IVendorDataService.SaveVendor
        Dim operation = Vendor.CurrentVendorOperation
        If operation IsNot Nothing Then Table(Of VendorOperation).Save(operation)
        If Vendor.VendorOwners IsNot Nothing Then Vendor.VendorOwners.ForEach(Sub(o) Table(Of VendorOwner).Save(o))
        ' The vendor screen builds one link beside each owner, in the same order; a new owner's link takes its ID.
        For i = 0 To If(Vendor.VendorToVendorOwners?.Count, 0) - 1
            Dim link = Vendor.VendorToVendorOwners(i)
            If link.VendorOwner IsNot Nothing AndAlso link.VendorOwner.ID = 0 AndAlso i < If(Vendor.VendorOwners?.Count, 0) Then link.VendorOwner = Vendor.VendorOwners(i)
        Next
        If operation IsNot Nothing Then
            If Vendor.VendorOperationToStates IsNot Nothing Then Vendor.VendorOperationToStates.ForEach(Sub(s) s.VendorOperationID = operation.ID)
            If HoursOfOperations IsNot Nothing Then
                For Each old In Table(Of HoursOfOperation).Where(Function(h) h.VendorOperationID = operation.ID)
                    Table(Of HoursOfOperation).Remove(old.ID)
                Next
                For Each h In HoursOfOperations
                    h.VendorOperationID = operation.ID
                    Table(Of HoursOfOperation).Save(h)
                Next
            End If
        End If
        Dim authorization = Vendor.CurrentVendorAuthorization
        If authorization IsNot Nothing Then
            If authorization.AssessmentAnswers IsNot Nothing Then authorization.AssessmentAnswers.ForEach(Sub(a) Table(Of AssessmentAnswer).Save(a))
            ' A new authorization is a new application with its checklist; a stored one keeps the checklist as its step saves left it.
            Dim stored = Table(Of VendorAuthorization).Find(authorization.ID)
            If stored Is Nothing AndAlso authorization.VendorAuthorizationStatusID = 0 Then authorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.ApprovalInProgress
            Table(Of VendorAuthorization).Save(authorization)
            authorization.VendorAuthorizationSteps = If(stored Is Nothing, NewChecklist(authorization.ID, authorization.VendorAuthorizationSteps), stored.VendorAuthorizationSteps)
        End If
        ' A new vendor gets the next application ID, and its history the application.
        Dim isNew = Vendor.ID = 0
        If Vendor.ID = 0 Then Vendor.ApplicationId = Table(Of Vendor).All().Select(Function(v) v.ApplicationId).DefaultIfEmpty(0).Max() + 1
        Table(Of Vendor).Save(Vendor)
        If isNew Then RecordVendorEvent(Vendor.ID, VendorEventType.Application, "Application " & Vendor.ApplicationId & " received")
        Return Vendor
    End Function

    Public Function SaveVendorRiskAnalysisSetting(Setting As VendorRiskAnalysisSetting) As Integer Implements IVendorDataService.SaveVendorRiskAnalysisSetting
        Return Table(Of VendorRiskAnalysisSetting).Save(Setting)
    End Function

    Public Function GetVendorRiskAnalysisSetting(ID As Integer?) As VendorRiskAnalysisSetting Implements IVendorDataService.GetVendorRiskAnalysisSetting
        Return If(ID.HasValue, Table(Of VendorRiskAnalysisSetting).Find(ID.Value), Table(Of VendorRiskAnalysisSetting).All().LastOrDefault())
    End Function

    Public Function GetVendorRiskAnalysis(ID As Integer) As VendorRiskAnalysis Implements IVendorDataService.GetVendorRiskAnalysis
        Return Table(Of VendorRiskAnalysis).Find(ID)
    End Function

    Public Function GetVendorToVendorRiskAnalysis(VendorRiskAnalysisID As Integer, VendorID As Integer) As VendorToVendorRiskAnalysis Implements IVendorDataService.GetVendorToVendorRiskAnalysis
        Return Table(Of VendorToVendorRiskAnalysis).Where(Function(r) r.VendorRiskAnalysisID = VendorRiskAnalysisID AndAlso r.VendorID = VendorID).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The vendors the search filter finds (StartRow counts from 1), in the sort fields' order (by name when none):
    ''' each text given is part of the vendor's (digits only for the phone), each list given holds the vendor's value
    ''' (status: its current authorization's; peer group: its assignment in effect today), each flag set must hold.
    ''' </summary>
    Private Shared Function FindVendors(Filter As VendorSearchFilter) As List(Of VendorSearchResult)
        Dim f = Filter
        Dim has = Function(value As String, part As String) String.IsNullOrEmpty(part) OrElse (value IsNot Nothing AndAlso value.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0)
        Dim digits = Function(text As String) New String(If(text, "").Where(AddressOf Char.IsDigit).ToArray())
        Dim any = Function(ids As List(Of Integer), id As Integer) ids Is Nothing OrElse ids.Count = 0 OrElse ids.Contains(id)
        Dim statusOf = Function(v As Vendor) If(v.CurrentVendorAuthorization Is Nothing, 0, v.CurrentVendorAuthorization.VendorAuthorizationStatusID)
        Dim ownerNames = Function(v As Vendor) If(v.VendorOwners, New List(Of VendorOwner)).Concat(If(v.VendorToVendorOwners, New List(Of VendorToVendorOwner)).Select(Function(o) o.VendorOwner)).
                                                   Where(Function(o) o IsNot Nothing).Select(Function(o) If(Table(Of VendorOwner).Find(o.ID), o).LastName)
        Dim peerGroupOf = Function(v As Vendor) If(New VendorService().GetPeerGroupAssignments(v.ID).Where(Function(a) a.StartDate.Date <= Date.Today AndAlso (Not a.EndDate.HasValue OrElse a.EndDate.Value.Date >= Date.Today)).
                                                       OrderByDescending(Function(a) a.StartDate).FirstOrDefault()?.PeerGroupID, 0)
        Dim found = From v In Table(Of Vendor).All()
                    Where has(v.Name, f.VendorName) AndAlso
                          (String.IsNullOrEmpty(f.VendorWicId) OrElse v.WicId = f.VendorWicId) AndAlso
                          (String.IsNullOrEmpty(f.SNAPID) OrElse v.VendorSNAPId = f.SNAPID) AndAlso
                          (String.IsNullOrEmpty(f.VendorAppID) OrElse v.ApplicationId.ToString() = f.VendorAppID) AndAlso
                          any(f.LocalAgencyIDs, v.LocalAgencyID.GetValueOrDefault()) AndAlso
                          any(f.VendorStatusIDs, statusOf(v)) AndAlso
                          any(f.StoreTypeIDs, v.VendorStoreTypeID) AndAlso
                          any(f.PeerGroupIDs, peerGroupOf(v)) AndAlso
                          (f.GeographicAreaIDs Is Nothing OrElse f.GeographicAreaIDs.Count = 0 OrElse InGeographicAreas(v, f.GeographicAreaIDs)) AndAlso
                          (Not f.VendorParentID.HasValue OrElse v.VendorParentID = f.VendorParentID) AndAlso
                          (Not f.HighRisk OrElse v.IsHighRisk) AndAlso
                          (Not f.HasOpenInvestigation OrElse Table(Of Investigation).Where(Function(i) i.VendorID = v.ID AndAlso i.ClosedDate = Date.MinValue).Any()) AndAlso
                          (Not f.OpenMonitoringVisit OrElse New VendorService().GetOpenMonitoringVisitCount(v.ID) > 0) AndAlso
                          (String.IsNullOrEmpty(f.Probationable) OrElse v.Probationable = CBool(f.Probationable)) AndAlso
                          (String.IsNullOrEmpty(digits(f.Phone)) OrElse digits(v.Phone?.Number).Contains(digits(f.Phone))) AndAlso
                          has(v.CurrentPhysicalAddress?.GetFullAddress(), f.Address) AndAlso
                          (String.IsNullOrEmpty(f.OwnerLastName) OrElse ownerNames(v).Any(Function(n) has(n, f.OwnerLastName)))
                    Order By v.Name
                    Select New VendorSearchResult With {.ID = v.ID, .VendorID = v.ID, .WicID = v.WicId, .Name = v.Name, .LocalAgencyID = v.LocalAgencyID, .Parent = v.VendorParent?.Name,
                                                        .StatusDisplay = LookupTable(Of Lookup.VendorAuthorizationStatus).Find(statusOf(v))?.Name, .FullAddress = v.CurrentPhysicalAddress?.GetFullAddress(),
                                                        .LocalAgency = v.LocalAgency?.LocalAgencyName, .SNAPID = v.VendorSNAPId}
        Return SortedBy(found, f.SortFields)
    End Function

    ''' <summary>Whether the vendor's store is in one of the geographic areas: its ZIP code or county is one of an area's.</summary>
    Private Shared Function InGeographicAreas(v As Vendor, GeographicAreaIDs As List(Of Integer)) As Boolean
        Dim address = v.CurrentPhysicalAddress
        Return address IsNot Nothing AndAlso GeographicAreaIDs.SelectMany(Function(id) If(Table(Of GeographicArea).Find(id)?.GeographicAreaDefinitions, New List(Of GeographicAreaDefinition))).
            Any(Function(d) (Not String.IsNullOrEmpty(d.ZipCode) AndAlso d.ZipCode = address.ZipCode) OrElse (d.CountyID.HasValue AndAlso d.CountyID.Value = address.CountyID.GetValueOrDefault()))
    End Function

    Public Function SaveVendorOperation(Operation As VendorOperation) As Integer Implements IVendorDataService.SaveVendorOperation
        Return Table(Of VendorOperation).Save(Operation)
    End Function

    ''' <summary>
    ''' The vendor's events of that type (of every type when Nothing) from StartDate through the day EndDate: those recorded, and, as a view
    ''' over the tables of the records that the history opens (VendorEvent.OnNavigate), one for each stored record of the vendor, with the
    ''' record's ID (a risk analysis: the analysis's) and date. Such an event's EventTypeString is the folder's group of it (a visit is
    ''' Monitoring, a termination Authorization, a risk analysis Risk): the folder filters and attaches its open handlers by group, and
    ''' a type filter keeps the events of that type or group.
    ''' </summary>
    Public Function GetVendorEvents(VendorID As Integer, EventType As VendorEventType?, StartDate As Date?, EndDate As Date?) As List(Of VendorEvent) Implements IVendorDataService.GetVendorEvents
        Dim kinds As (EventType As VendorEventType, Category As VendorEventType, Rows As IEnumerable(Of (ID As Integer, VendorID As Integer, EventDate As Date)))() = {
            (VendorEventType.MonitoringVisit, VendorEventType.Monitoring, Table(Of MonitoringVisit).All().Select(Function(r) (r.ID, r.VendorID, r.DateOfVisit))),
            (VendorEventType.ComplianceBuy, VendorEventType.Purchase, Table(Of ComplianceBuy).All().Select(Function(r) (r.ID, r.VendorID, r.BuyDate))),
            (VendorEventType.Investigation, VendorEventType.Investigation, Table(Of Investigation).All().Select(Function(r) (r.ID, r.VendorID, r.OpenedDate))),
            (VendorEventType.CommunicationTracking, VendorEventType.Communication, Table(Of VendorCommunication).All().Select(Function(r) (r.ID, r.VendorID, r.SentDate))),
            (VendorEventType.VendorAppeal, VendorEventType.VendorAppeal, Table(Of VendorAppealHearing).All().Select(Function(r) (r.ID, r.VendorID, r.RequestedDate))),
            (VendorEventType.DisqualifiedStatusChange, VendorEventType.Disqualification, Table(Of VendorDisqualification).All().Select(Function(r) (r.ID, r.VendorID, r.DisqualificationDate))),
            (VendorEventType.PriceSurvey, VendorEventType.PriceSurveys, Table(Of PriceSurvey).Where(Function(r) Not r.IsDeleted).Select(Function(r) (r.ID, r.VendorID, r.SurveyDate))),
            (VendorEventType.Violation, VendorEventType.Violation, Table(Of VendorViolation).All().Select(Function(r) (r.ID, r.VendorID, r.[Date]))),
            (VendorEventType.Termination, VendorEventType.Authorization, Table(Of VendorTermination).All().Select(Function(r) (r.ID, r.VendorID, r.EffectiveTerminationDate))),
            (VendorEventType.VendorRiskAnalysis, VendorEventType.Risk, Table(Of VendorToVendorRiskAnalysis).All().Select(Function(r) (r.VendorRiskAnalysisID, r.VendorID, If(Table(Of VendorRiskAnalysis).Find(r.VendorRiskAnalysisID)?.AnalysisDate, Date.MinValue))))}
        Dim records = kinds.SelectMany(Function(k) k.Rows.Where(Function(r) r.VendorID = VendorID).Select(Function(r) New VendorEvent With {.ID = r.ID, .VendorID = VendorID, .EventType = k.EventType, .EventDate = r.EventDate,
                                           .EventTypeString = Tormevo.Framework.ExtensionMethods.StringValue(k.Category), .ShortDescription = Tormevo.Framework.ExtensionMethods.StringValue(k.EventType)}))
        Return Table(Of VendorEvent).All().Concat(records).Where(Function(e) e.VendorID = VendorID AndAlso (Not EventType.HasValue OrElse e.EventType = EventType.Value OrElse
                                                                  e.EventTypeString = Tormevo.Framework.ExtensionMethods.StringValue(EventType.Value)) AndAlso
                                                                 (Not StartDate.HasValue OrElse e.EventDate >= StartDate.Value) AndAlso
                                                                 (Not EndDate.HasValue OrElse e.EventDate.Date <= EndDate.Value)).ToList()
    End Function

    ''' <summary>Records an event in the vendor's history (what GetVendorEvents lists), dated now.</summary>
    Private Shared Sub RecordVendorEvent(VendorID As Integer, EventType As VendorEventType, Description As String)
        Table(Of VendorEvent).Save(New VendorEvent With {.VendorID = VendorID, .EventType = EventType, .EventTypeString = Tormevo.Framework.ExtensionMethods.StringValue(EventType),
                                                         .EventDate = Date.Now, .ShortDescription = Description, .LongDescription = Description})
    End Sub

    Public Function GetVendorParent(ID As Integer) As VendorParent Implements IVendorDataService.GetVendorParent
        Return Table(Of VendorParent).Find(ID)
    End Function

    Public Sub DeleteUnapprovedAndUnassociatedVendorParents() Implements IVendorDataService.DeleteUnapprovedAndUnassociatedVendorParents
        For Each p In Table(Of VendorParent).Where(Function(vp) Not vp.IsApproved AndAlso Not Table(Of Vendor).All().Any(Function(v) v.VendorParentID.GetValueOrDefault() = vp.ID))
            Table(Of VendorParent).Remove(p.ID)
        Next
    End Sub

    Public Function SaveVendorParent(Parent As VendorParent) As VendorParent Implements IVendorDataService.SaveVendorParent
        If Parent.VendorContactPersons IsNot Nothing Then Parent.VendorContactPersons.ForEach(Sub(c) Table(Of VendorContactPerson).Save(c))
        Table(Of VendorParent).Save(Parent)
        If Parent.VendorParentOwners IsNot Nothing Then
            For Each o In Parent.VendorParentOwners
                o.VendorParentID = Parent.ID
                Table(Of VendorParentOwner).Save(o)
            Next
        End If
        Return Parent
    End Function

    Public Sub DeleteVendorContactPerson(ID As Integer) Implements IVendorDataService.DeleteVendorContactPerson
        Table(Of VendorContactPerson).Remove(ID)
    End Sub

    Public Sub DeleteVendorParentOwner(ID As Integer) Implements IVendorDataService.DeleteVendorParentOwner
        Table(Of VendorParentOwner).Remove(ID)
    End Sub

    Public Function SaveVendorParentOwner(Owner As VendorParentOwner) As Integer Implements IVendorDataService.SaveVendorParentOwner
        Return Table(Of VendorParentOwner).Save(Owner)
    End Function

    Public Function GetVendorAuthorization(ID As Integer) As VendorAuthorization Implements IVendorDataService.GetVendorAuthorization
        Return StoredAuthorization(Table(Of VendorAuthorization).Find(ID))
    End Function

    ''' <summary>
    ''' Stores the authorization; a status object given (as VendorCheckItemFinishPopup approves) sets its status ID.
    ''' The vendor holding it holds it as stored, as the vendor searches read it.
    ''' </summary>
    Public Sub SaveVendorAuthorization(Authorization As VendorAuthorization) Implements IVendorDataService.SaveVendorAuthorization
        If Authorization.VendorAuthorizationStatus IsNot Nothing Then Authorization.VendorAuthorizationStatusID = Authorization.VendorAuthorizationStatus.ID
        Table(Of VendorAuthorization).Save(Authorization)
        For Each v In Table(Of Vendor).All()
            If v.CurrentVendorAuthorization?.ID = Authorization.ID Then v.CurrentVendorAuthorization = Authorization
            If v.ReauthorizationVendorAuthorization?.ID = Authorization.ID Then v.ReauthorizationVendorAuthorization = Authorization
        Next
    End Sub

    Public Function GetVendorAuthorizationStep(VendorAuthorizationStepID As Integer) As VendorAuthorizationStep Implements IVendorDataService.GetVendorAuthorizationStep
        Return Table(Of VendorAuthorization).All().Where(Function(a) a.VendorAuthorizationSteps IsNot Nothing).SelectMany(Function(a) a.VendorAuthorizationSteps).FirstOrDefault(Function(s) s.VendorAuthorizationStepID = VendorAuthorizationStepID)
    End Function

    Public Function GetVendorAssessmentQuestions() As List(Of AssessmentQuestion) Implements IVendorDataService.GetVendorAssessmentQuestions
        Return Table(Of AssessmentQuestion).Where(Function(q) q.IsVendorAssessment).OrderBy(Function(q) q.SortOrder).ToList()
    End Function

    Public Function FinishSystemVendorAuthorizationStep(VendorAuthorizationID As Integer, SystemStep As VendorAuthorization.SystemVendorAuthorizationSteps, Comment As String) As VendorAuthorizationStep Implements IVendorDataService.FinishSystemVendorAuthorizationStep
        Dim auth = Table(Of VendorAuthorization).Find(VendorAuthorizationID)
        If auth Is Nothing Then Throw New FaultException("No vendor authorization " & VendorAuthorizationID & ".")
        Dim [step] = auth.VendorAuthorizationSteps?.FirstOrDefault(Function(s) s.SystemDefinedVendorAuthorizationStepID.GetValueOrDefault() = SystemStep AndAlso Not s.IsFinished)
        If [step] Is Nothing Then Return Nothing
        [step].IsFinished = True
        [step].CompletedDatetime = Date.Now
        [step].Comment = Comment
        Return [step]
    End Function

    ' Food-benefit and M-O operations
    Public Function GetComments(CommentThreadID As Integer) As List(Of Comment) Implements IVendorDataService.GetComments
        Return Table(Of Comment).Where(Function(c) c.CommentThreadID = CommentThreadID)
    End Function

    Public Function GetAssessedVendorViolations(InvestigationActionID As Integer) As List(Of VendorViolation) Implements IVendorDataService.GetAssessedVendorViolations
        Return Table(Of VendorViolation).Where(Function(v) v.IsAssessed AndAlso v.InvestigationActionID.GetValueOrDefault() = InvestigationActionID)
    End Function

    Public Function GetMonitoringVisitByID(ID As Integer) As MonitoringVisit Implements IVendorDataService.GetMonitoringVisitByID
        Return Table(Of MonitoringVisit).Find(ID)
    End Function

    Public Function GetObligationRedemptionPercentageCalCulationDates() As List(Of Date) Implements IVendorDataService.GetObligationRedemptionPercentageCalCulationDates
        ' The days percentages were calculated on, latest first.
        Return Table(Of ObligationRedemptionPercentage).All().Select(Function(p) p.CalculationDate.Date).Distinct().OrderByDescending(Function(d) d).ToList()
    End Function

    Public Function GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate As Date) As List(Of ObligationRedemptionPercentage) Implements IVendorDataService.GetObligationRedemptionPercentagesbyCalculationDate
        Return Table(Of ObligationRedemptionPercentage).Where(Function(p) p.CalculationDate.Date = SelectedCalculationDate.Date)
    End Function

    Public Function CalculateProbableFoodInstrumentObligation(StateAgencyID As Integer, ID As Integer, IncludePaid As Boolean) As Decimal Implements IVendorDataService.CalculateProbableFoodInstrumentObligation
        ' What the state agency's food instruments of the participation month (ID) will probably cost: each unpaid,
        ' unexpired instrument's obligation times the latest redemption percentage of its creation status (100 when none
        ' is calculated); IncludePaid adds what the paid ones cost.
        Dim latest = Table(Of ObligationRedemptionPercentage).All().GroupBy(Function(p) p.ctFICreationStatusID).
            ToDictionary(Function(g) g.Key, Function(g) g.OrderByDescending(Function(p) p.CalculationDate).First().RedemptionPercentage)
        Dim total As Decimal = 0
        For Each fi In Table(Of FoodInstrument).Where(Function(f) f.ParticipationMonthID = ID AndAlso StateAgencyIDOfClinic(f.ClinicID) = StateAgencyID)
            If fi.PaidAmount <> 0 Then
                If IncludePaid Then total += fi.PaidAmount
            ElseIf Not fi.IsExpired Then
                total += fi.ObligationAmount * If(latest.ContainsKey(fi.ctFICreationStatusID), latest(fi.ctFICreationStatusID), 100D) / 100D
            End If
        Next
        Return total
    End Function

    Public Function GetAllManufacturers() As List(Of Manufacturer) Implements IVendorDataService.GetAllManufacturers
        Return Table(Of Manufacturer).All()
    End Function

    Public Function AddOrUpdateNteRule(NTERule As NTERule) As Integer Implements IVendorDataService.AddOrUpdateNteRule
        Return Table(Of NTERule).Save(NTERule)
    End Function

    Public Function CheckNTERuleName(RuleName As String) As Boolean Implements IVendorDataService.CheckNTERuleName
        ' True when a rule of that name exists already.
        Return Table(Of NTERule).Where(Function(r) String.Equals(If(r.Name, "").Trim(), If(RuleName, "").Trim(), StringComparison.OrdinalIgnoreCase)).Any()
    End Function

    Public Function GetNteRule(NTERuleSetID As Integer) As NTERule Implements IVendorDataService.GetNteRule
        Return Table(Of NTERule).Find(NTERuleSetID)
    End Function

    Public Function GetMockParticipantsActiveCardDetails(IsEducationalBuy As Boolean) As List(Of Tuple(Of Integer, Integer, String, Date)) Implements IVendorDataService.GetMockParticipantsActiveCardDetails
        ' For each fictional participant of that kind with an active card (its family's latest card issuance not deactivated):
        ' (participant ID, card issuance ID, card number, when the card was issued).
        Dim deactivated = Table(Of CardDeactivation).Where(Function(d) d.CardIssuance IsNot Nothing).Select(Function(d) d.CardIssuance.ID).ToList()
        Dim details As New List(Of Tuple(Of Integer, Integer, String, Date))
        For Each participant In Table(Of MockParticipant).Where(Function(m) m.IsEducationalBuy = IsEducationalBuy)
            Dim card = Table(Of CardIssuance).Where(Function(c) c.FamilyID = participant.FamilyID AndAlso Not c.FosterIndividualID.HasValue).LastOrDefault()
            If card IsNot Nothing AndAlso Not deactivated.Contains(card.ID) Then details.Add(Tuple.Create(participant.ID, card.ID, card.CardNumber, If(card.IssueDate = Date.MinValue, card.CreatedDate, card.IssueDate)))
        Next
        Return details
    End Function

    Public Function GetEducationalBuyParticipants() As List(Of MockParticipant) Implements IVendorDataService.GetEducationalBuyParticipants
        Return Table(Of MockParticipant).Where(Function(m) m.IsEducationalBuy)
    End Function

    Public Function GetComplianceBuyParticipants() As List(Of MockParticipant) Implements IVendorDataService.GetComplianceBuyParticipants
        Return Table(Of MockParticipant).Where(Function(m) Not m.IsEducationalBuy)
    End Function

    Public Function SaveMockParticipant(Participant As MockParticipant) As Integer Implements IVendorDataService.SaveMockParticipant
        ' Kept with the names a read gives it: in full (as the page lists it and the instruments print it) and the first name.
        Participant.FullName = Participant.FirstName & " " & Participant.LastName
        Participant.FullNameToPrintOnCheck = Participant.FullName
        Participant.FirstNameMiddleInitial = Participant.FirstName
        Return Table(Of MockParticipant).Save(Participant)
    End Function

    ' Appointments, clinic hours and calendar operations
    Public Function GetPeerGroups(IncludeInactive As Boolean) As List(Of PeerGroup) Implements IVendorDataService.GetPeerGroups
        Return Table(Of PeerGroup).Where(Function(g) IncludeInactive OrElse Not g.Inactive)
    End Function

    Public Function GetPeerGroup(ID As Integer) As PeerGroup Implements IVendorDataService.GetPeerGroup
        Return Table(Of PeerGroup).Find(ID)
    End Function

    Public Function DeletePeerGroup(ID As Integer) As Boolean Implements IVendorDataService.DeletePeerGroup
        Return Table(Of PeerGroup).Remove(ID)
    End Function

    ' Formula and grocery suppliers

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

    ' Geographic areas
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

    Public Function GetAlertsForVendor(VendorID As Integer) As List(Of AlertVendor) Implements IVendorDataService.GetAlertsForVendor
        Return Table(Of AlertVendor).Where(Function(a) a.VendorID = VendorID)
    End Function

    Public Function SaveAlertVendor(Alert As AlertVendor) As Integer Implements IVendorDataService.SaveAlertVendor
        Return Table(Of AlertVendor).Save(Alert)
    End Function

    Public Function GetNteStats(UPCID As Integer, PeerGroupID As Integer, AsOf As Date) As NTEStats Implements IVendorDataService.GetNteStats
        Return Table(Of NTEStats).Where(Function(s) s.UPCID = UPCID AndAlso s.PeerGroupID = PeerGroupID AndAlso s.EffectiveDate <= AsOf) _
                                 .OrderBy(Function(s) s.EffectiveDate).LastOrDefault()
    End Function

    Public Function GetAvailableComplianceBuyEBTTransactions(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuyEBTRedemptionTransaction) Implements IVendorDataService.GetAvailableComplianceBuyEBTTransactions
        Dim used = Table(Of ComplianceBuyEBTRedemptionTransaction).All().Select(Function(c) c.EBTRedemptionTransactionID).ToList()
        Return Table(Of EBTRedemptionTransaction).Where(Function(t) t.VendorID = VendorID AndAlso t.MockParticipantID = MockParticipantID AndAlso Not used.Contains(t.ID) AndAlso
                                                           (Not StartDate.HasValue OrElse t.EBTTransactionDateTime >= StartDate.Value) AndAlso
                                                           (Not EndDate.HasValue OrElse t.EBTTransactionDateTime < EndDate.Value.Date.AddDays(1))) _
            .Select(Function(t) New ComplianceBuyEBTRedemptionTransaction With {.EBTRedemptionTransaction = t, .EBTRedemptionTransactionID = t.ID, .ReceiptTotalAmount = t.PaidAmount}).ToList()
    End Function

    Public Function GetAvailableComplianceBuyFoodInstruments(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuyDetail) Implements IVendorDataService.GetAvailableComplianceBuyFoodInstruments
        Dim mock = Table(Of MockParticipant).Find(MockParticipantID)
        If mock Is Nothing Then Return New List(Of ComplianceBuyDetail)
        Dim used = Table(Of ComplianceBuyDetail).All().Select(Function(c) c.FoodInstrumentID).ToList()
        Return Table(Of FoodInstrument).Where(Function(f) f.VendorID.GetValueOrDefault() = VendorID AndAlso f.MockParticipantID = MockParticipantID AndAlso Not used.Contains(f.ID) AndAlso
                                                  (Not StartDate.HasValue OrElse f.PaidDate.HasValue AndAlso f.PaidDate.Value >= StartDate.Value) AndAlso
                                                  (Not EndDate.HasValue OrElse f.PaidDate.HasValue AndAlso f.PaidDate.Value < EndDate.Value.Date.AddDays(1))) _
            .Select(Function(f) New ComplianceBuyDetail With {.FoodInstrument = f, .FoodInstrumentID = f.ID}).ToList()
    End Function

    Public Function GetAvailableMockParticipants(VendorID As Integer, WithFoodInstruments As Boolean, WithEBTTransactions As Boolean, StartDate As Date?, EndDate As Date?) As List(Of MockParticipant) Implements IVendorDataService.GetAvailableMockParticipants
        Return Table(Of MockParticipant).Where(Function(m) (WithFoodInstruments AndAlso GetAvailableComplianceBuyFoodInstruments(VendorID, m.ID, StartDate, EndDate).Any()) OrElse
                                                  (WithEBTTransactions AndAlso GetAvailableComplianceBuyEBTTransactions(VendorID, m.ID, StartDate, EndDate).Any()))
    End Function

    Public Function GetEBTRedemptionDiscrepancies(IncludeDismissed As Boolean, Filter As EBTRedemptionDiscrepancySearchObject) As List(Of EBTRedemptionDiscrepancySearchObject) Implements IVendorDataService.GetEBTRedemptionDiscrepancies
        Return Table(Of RedemptionDiscrepancy).Where(Function(d) IncludeDismissed OrElse Not d.IsDismissed).Select(Function(d)
            Dim transaction = Table(Of EBTRedemptionTransaction).Find(d.EBTRedemptionTransactionID)
            Return New EBTRedemptionDiscrepancySearchObject With {.ID = d.ID, .Description = d.Description, .RedemptionTransaction = transaction,
                .FamilyWicID = If(transaction IsNot Nothing, transaction.FamilyWicID, 0),
                .MockParticipantID = If(transaction IsNot Nothing AndAlso transaction.MockParticipantID > 0, transaction.MockParticipantID, CType(Nothing, Integer?))}
        End Function).Where(Function(r) Filter Is Nothing OrElse
            ((Filter.FamilyWicID = 0 OrElse r.FamilyWicID = Filter.FamilyWicID) AndAlso
             (Not Filter.MockParticipantID.HasValue OrElse r.MockParticipantID.Equals(Filter.MockParticipantID)) AndAlso
             (String.IsNullOrEmpty(Filter.Description) OrElse (r.Description IsNot Nothing AndAlso r.Description.IndexOf(Filter.Description, StringComparison.OrdinalIgnoreCase) >= 0)))).ToList()
    End Function

    Public Function DismissEBTRedemptionDiscrepancies(IDs As List(Of Integer)) As Boolean Implements IVendorDataService.DismissEBTRedemptionDiscrepancies
        For Each discrepancy In Table(Of RedemptionDiscrepancy).Where(Function(d) IDs.Contains(d.ID))
            discrepancy.IsDismissed = True
        Next
        Return True
    End Function

    Public Function GetViolation(ID As Integer) As Violation Implements IVendorDataService.GetViolation
        Return WithType(Table(Of Violation).Find(ID))
    End Function

    Public Function GetAllViolations() As List(Of Violation) Implements IVendorDataService.GetAllViolations
        Return Table(Of Violation).All().Select(AddressOf WithType).ToList()
    End Function

    ''' <summary>The violation with its type's name and its display ID (the type name's first letter, the ID padded to three digits), as ViolationDefinition shows it.</summary>
    Private Shared Function WithType(Violation As Violation) As Violation
        If Violation Is Nothing Then Return Nothing
        Violation.ViolationTypeName = LookupTable(Of Lookup.ViolationType).Find(Violation.ctViolationTypeID)?.Name
        Violation.IdDisplay = If(String.IsNullOrEmpty(Violation.ViolationTypeName), "", Violation.ViolationTypeName.Substring(0, 1)) & Violation.ID.ToString("000")
        Return Violation
    End Function

    Public Function GetIsViolationUsed(ViolationID As Integer) As Boolean Implements IVendorDataService.GetIsViolationUsed
        Return Table(Of VendorViolation).Where(Function(v) v.ViolationID = ViolationID).Count > 0
    End Function

    Public Function SaveViolation(Violation As Violation) As Integer Implements IVendorDataService.SaveViolation
        Return Table(Of Violation).Save(Violation)
    End Function

    Public Function GetInvestigationsByVendorID(VendorID As Integer) As List(Of Investigation) Implements IVendorDataService.GetInvestigationsByVendorID
        Return Table(Of Investigation).Where(Function(i) i.VendorID = VendorID)
    End Function

    Public Function SaveInvestigation(Investigation As Investigation) As Integer Implements IVendorDataService.SaveInvestigation
        ' A case saved with its closed date (InvestigationClosePopup) is closed (status 2): no longer the vendor's open case.
        If Investigation.ClosedDate <> Date.MinValue Then Investigation.lkInvestigationStatusID = 2
        Return Table(Of Investigation).Save(Investigation)
    End Function

    Public Function InsertOrUpdateEducationalBuy(ServerID As Integer, Buy As EducationalBuy) As EducationalBuy Implements IVendorDataService.InsertOrUpdateEducationalBuy
        Table(Of EducationalBuy).Save(Buy)
        For Each detail In Buy.EducationalBuyDetails
            detail.EducationalBuyID = Buy.ID
        Next
        For Each detail In Buy.EducationalBuyFoodInstrumentDetails
            detail.EducationalBuyID = Buy.ID
        Next
        Return Buy
    End Function


    Public Function GenerateFoodInstrumentForComplianceBuy(ServerID As Integer, FoodInstruments As List(Of FoodInstrument), IsEBTEnabled As Boolean) As String Implements IVendorDataService.GenerateFoodInstrumentForComplianceBuy
        SyncLock GetType(FoodInstrument)
            Dim first = Table(Of FoodInstrument).All().Select(Function(f) f.SerialNumber).DefaultIfEmpty(0).Max() + 1
            For i = 0 To FoodInstruments.Count - 1
                FoodInstruments(i).SerialNumber = first + i
                ' Online unless made on a disconnected clinic's server (the state server is 1), as the issuance marks them.
                FoodInstruments(i).IsOnline = ServerID = 1
                ' Created for an EBT clinic (benefits still to issue), Printed otherwise: the status the page reads them back by.
                FoodInstruments(i).ctFICreationStatusID = If(IsEBTEnabled, FoodInstrumentCreationStatus.Created, FoodInstrumentCreationStatus.Printed)
                FoodService.SaveWithDetails(FoodInstruments(i))
            Next
            Return first & "-" & (first + Math.Max(FoodInstruments.Count - 1, 0))
        End SyncLock
    End Function

    Public Function GetPriceSurvey(ID As Integer) As PriceSurvey Implements IVendorDataService.GetPriceSurvey
        Return Table(Of PriceSurvey).Find(ID)
    End Function

    Public Function GetPriceSurveysByVendor(VendorID As Integer) As List(Of PriceSurvey) Implements IVendorDataService.GetPriceSurveysByVendor
        Return Table(Of PriceSurvey).Where(Function(s) s.VendorID = VendorID)
    End Function

    Public Function SavePriceSurvey(Survey As PriceSurvey) As Integer Implements IVendorDataService.SavePriceSurvey
        Return Table(Of PriceSurvey).Save(Survey)
    End Function

    Public Sub DeletePriceSurvey(ID As Integer) Implements IVendorDataService.DeletePriceSurvey
        Table(Of PriceSurvey).Remove(ID)
    End Sub

    Public Function SaveFoodBasket(Basket As FoodBasket) As FoodBasket Implements IVendorDataService.SaveFoodBasket
        Table(Of FoodBasket).Save(Basket)
        For Each old In Table(Of FoodBasketDetail).Where(Function(d) d.FoodBasketID = Basket.ID)
            Table(Of FoodBasketDetail).Remove(old.ID)
        Next
        For Each detail In Basket.FoodBasketDetails
            detail.FoodBasketID = Basket.ID
            Table(Of FoodBasketDetail).Save(detail)
        Next
        Return Basket
    End Function

    Public Sub DeleteFoodBasket(FoodBasketID As Integer) Implements IVendorDataService.DeleteFoodBasket
        For Each detail In Table(Of FoodBasketDetail).Where(Function(d) d.FoodBasketID = FoodBasketID)
            Table(Of FoodBasketDetail).Remove(detail.ID)
        Next
        Table(Of FoodBasket).Remove(FoodBasketID)
    End Sub

    Public Function GetIsFoodBasketUsed(FoodBasketID As Integer) As Boolean Implements IVendorDataService.GetIsFoodBasketUsed
        ' A basket is used once a price survey priced it.
        Return Table(Of PriceSurvey).Where(Function(s) s.FoodBasketID.GetValueOrDefault() = FoodBasketID).Any()
    End Function

    Public Function GetPeerGroupCriteria() As List(Of PeerGroupCriteria) Implements IVendorDataService.GetPeerGroupCriteria
        Return Table(Of PeerGroupCriteria).All()
    End Function

    Public Function GetActivePeerGroupCriteriaSetting(AsOf As Date) As PeerGroupCriteriaSetting Implements IVendorDataService.GetActivePeerGroupCriteriaSetting
        Return Table(Of PeerGroupCriteriaSetting).Where(Function(s) s.EffectiveDate <= AsOf).OrderByDescending(Function(s) s.EffectiveDate).ThenByDescending(Function(s) s.ID).FirstOrDefault()
    End Function

    Public Function SavePeerGroupCriteriaSetting(Setting As PeerGroupCriteriaSetting) As Integer Implements IVendorDataService.SavePeerGroupCriteriaSetting
        Return Table(Of PeerGroupCriteriaSetting).Save(Setting)
    End Function

    Public Function GetVendorCommunicationTemplates() As List(Of VendorCommunicationTemplate) Implements IVendorDataService.GetVendorCommunicationTemplates
        Return Table(Of VendorCommunicationTemplate).All()
    End Function

    Public Function SaveVendorHighRisk(HighRisk As VendorHighRisk) As VendorHighRisk Implements IVendorDataService.SaveVendorHighRisk
        Table(Of VendorHighRisk).Save(HighRisk)
        ' The vendor is high risk while one of its records is in force (begun, not expired or removed).
        Dim vendor = Table(Of Vendor).Find(HighRisk.VendorID)
        If vendor IsNot Nothing Then
            vendor.IsHighRisk = Table(Of VendorHighRisk).Where(Function(h) h.VendorID = vendor.ID AndAlso h.EffectiveDate <= Date.Now AndAlso (Not h.ExpirationDate.HasValue OrElse h.ExpirationDate.Value > Date.Now)).Any()
            Table(Of Vendor).Save(vendor)
        End If
        Return HighRisk
    End Function

    Public Function GetVendorHighRisksByVendor(VendorID As Integer) As List(Of VendorHighRisk) Implements IVendorDataService.GetVendorHighRisksByVendor
        Return Table(Of VendorHighRisk).Where(Function(h) h.VendorID = VendorID)
    End Function

    Public Function SaveVendorHighRiskReasons(Reasons As List(Of VendorHighRiskReason)) As List(Of VendorHighRiskReason) Implements IVendorDataService.SaveVendorHighRiskReasons
        SyncLock GetType(VendorHighRiskReason)
            Dim highRiskIDs = Reasons.Select(Function(r) r.VendorHighRiskID).Distinct().ToList()
            For Each old In Table(Of VendorHighRiskReason).Where(Function(r) highRiskIDs.Contains(r.VendorHighRiskID))
                Table(Of VendorHighRiskReason).Remove(old.ID)
            Next
            Reasons.ForEach(Sub(r) Table(Of VendorHighRiskReason).Save(r))
        End SyncLock
        Return Reasons
    End Function

    Public Function GetVendorHighRiskReasonsByHighRisk(VendorHighRiskID As Integer) As List(Of VendorHighRiskReason) Implements IVendorDataService.GetVendorHighRiskReasonsByHighRisk
        Return Table(Of VendorHighRiskReason).Where(Function(r) r.VendorHighRiskID = VendorHighRiskID)
    End Function

    Public Function GetVendorPortalAppUsers(VendorID As Integer?, VendorParentID As Integer?) As List(Of VendorPortalAppUser) Implements IVendorDataService.GetVendorPortalAppUsers
        Return Table(Of VendorPortalAppUser).Where(Function(u) (Not VendorID.HasValue OrElse u.VendorID.GetValueOrDefault() = VendorID) AndAlso (Not VendorParentID.HasValue OrElse u.VendorParentID.GetValueOrDefault() = VendorParentID))
    End Function

    Public Sub SetVendorPortalUserActiveFlag(IsActive As Boolean, AppUserID As Integer) Implements IVendorDataService.SetVendorPortalUserActiveFlag
        Dim user = Table(Of AppUser).Find(AppUserID)
        If user Is Nothing Then Throw New FaultException("No user " & AppUserID & ".")
        user.IsActive = IsActive
        Table(Of AppUser).Save(user)
    End Sub

    Public Sub SetVendorPortalUserArchiveFlag(IsArchived As Boolean, AppUserID As Integer) Implements IVendorDataService.SetVendorPortalUserArchiveFlag
        Dim user = Table(Of AppUser).Find(AppUserID)
        If user Is Nothing Then Throw New FaultException("No user " & AppUserID & ".")
        user.IsArchived = IsArchived
        Table(Of AppUser).Save(user)
    End Sub

    Public Function GetVendorBankInfo(VendorID As Integer) As VendorBankInfo Implements IVendorDataService.GetVendorBankInfo
        Return Table(Of VendorBankInfo).Where(Function(b) b.VendorID = VendorID).FirstOrDefault()
    End Function

    Public Function SaveVendorBankInfo(Info As VendorBankInfo) As Integer Implements IVendorDataService.SaveVendorBankInfo
        RecordVendorEvent(Info.VendorID, VendorEventType.BankingPaymentInfo, "Bank information saved: " & Info.BankName)
        Return Table(Of VendorBankInfo).Save(Info)
    End Function

    Public Function GetVendorTermination(ID As Integer) As VendorTermination Implements IVendorDataService.GetVendorTermination
        Return Table(Of VendorTermination).Find(ID)
    End Function

    ''' <summary>Stores the termination; once its effective date has come, the vendor's current authorization is terminated.</summary>
    Public Function SaveVendorTermination(Termination As VendorTermination) As Integer Implements IVendorDataService.SaveVendorTermination
        Dim authorization = StoredAuthorization(Table(Of Vendor).Find(Termination.VendorID)?.CurrentVendorAuthorization)
        If authorization IsNot Nothing AndAlso Termination.EffectiveTerminationDate.Date <= Date.Today Then
            authorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Terminated
            authorization.VendorAuthorizationStatus = LookupTable(Of Lookup.VendorAuthorizationStatus).Find(authorization.VendorAuthorizationStatusID)
            SaveVendorAuthorization(authorization)
        End If
        Return Table(Of VendorTermination).Save(Termination)
    End Function

    Public Function GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID As Integer) As VendorMinimumInventory Implements IVendorDataService.GetCurrentVendorMinimumInventoryForPriceSurvey
        Return Table(Of VendorMinimumInventory).Where(Function(m) m.PeerGroupID = PeerGroupID).LastOrDefault()
    End Function

    Public Function SaveVendorMinimumInventory(Inventory As VendorMinimumInventory) As Integer Implements IVendorDataService.SaveVendorMinimumInventory
        Return Table(Of VendorMinimumInventory).Save(Inventory)
    End Function

    ''' <summary>Counts the peer groups, not the inventories, whose details name the subcategory.</summary>
    Public Function SearchVendorPriceSurveyAndMinimumInventoryDefintion(FoodSubcategoryID As Integer) As Integer Implements IVendorDataService.SearchVendorPriceSurveyAndMinimumInventoryDefintion
        Return Table(Of VendorMinimumInventory).Where(Function(m) m.VendorMinimumInventoryDetails IsNot Nothing AndAlso m.VendorMinimumInventoryDetails.Any(Function(d) d.FoodSubCategoryID = FoodSubcategoryID)) _
            .Select(Function(m) m.PeerGroupID).Distinct().Count()
    End Function

    Public Function GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID As Integer) As List(Of MandatoryTrainingVendor) Implements IVendorDataService.GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent
        Dim registered = Table(Of VendorTrainingEventHistory).Where(Function(h) h.StaffEventID = StaffEventID AndAlso h.Registered).Select(Function(h) h.VendorID).Distinct().ToList()
        Return (From v In Table(Of VendorViolation).Where(Function(v) v.StaffEventID = 0 AndAlso registered.Contains(v.VendorID))
                Let violation = Table(Of Violation).Find(v.ViolationID)
                Where violation IsNot Nothing AndAlso violation.ViolationPenalties IsNot Nothing AndAlso violation.ViolationPenalties.Any(Function(p) p.MandatoryTraining.GetValueOrDefault())
                Let vendor = Table(Of Vendor).Find(v.VendorID)
                Select New MandatoryTrainingVendor With {.VendorID = v.VendorID, .VendorName = If(vendor Is Nothing, Nothing, vendor.Name), .VendorViolationID = v.ID,
                                                         .ViolationDescription = violation.Description, .ViolationIdentifier = violation.IdDisplay}).ToList()
    End Function

    Public Function GetVendorViolation(ID As Integer) As VendorViolation Implements IVendorDataService.GetVendorViolation
        Return Table(Of VendorViolation).Find(ID)
    End Function

    Public Function SaveVendorViolation(VendorViolation As VendorViolation) As Integer Implements IVendorDataService.SaveVendorViolation
        Return Table(Of VendorViolation).Save(VendorViolation)
    End Function

    Public Function VendorTrainingComplianceSearch(LocalAgencyIDs As List(Of Integer)) As List(Of VendorTrainingComplianceSearchResult) Implements IVendorDataService.VendorTrainingComplianceSearch
        Dim result As New List(Of VendorTrainingComplianceSearchResult)
        For Each v In Table(Of Vendor).Where(Function(x) LocalAgencyIDs Is Nothing OrElse LocalAgencyIDs.Contains(x.LocalAgencyID.GetValueOrDefault()))
            Dim vendorID = v.ID
            Dim attended = (From h In Table(Of VendorTrainingEventHistory).Where(Function(x) x.VendorID = vendorID AndAlso x.Attended)
                            Let e = Table(Of StaffEvent).Find(h.StaffEventID)
                            Where e IsNot Nothing
                            Select e.ScheduledDate.Date).ToList()
            Dim owed = (From vv In Table(Of VendorViolation).Where(Function(x) x.VendorID = vendorID AndAlso x.StaffEventID = 0)
                        Let violation = Table(Of Violation).Find(vv.ViolationID)
                        Where violation IsNot Nothing AndAlso violation.ViolationPenalties IsNot Nothing AndAlso violation.ViolationPenalties.Any(Function(p) p.MandatoryTraining.GetValueOrDefault())
                        Select vv.[Date].Date).ToList()
            Dim agency = Table(Of LocalAgency).Find(v.LocalAgencyID.GetValueOrDefault())
            result.Add(New VendorTrainingComplianceSearchResult With {.VendorID = v.ID, .Name = v.Name, .HasNeverAttended = attended.Count = 0,
                .AnnualDaysDue = If(attended.Count = 0, CType(Nothing, Integer?), (attended.Max().AddYears(1) - Date.Today).Days),
                .MandatoryDaysDue = If(owed.Count = 0, CType(Nothing, Integer?), (Date.Today - owed.Min()).Days),
                .LocalAgencyName = If(agency Is Nothing, Nothing, agency.LocalAgencyName)})
        Next
        Return result
    End Function

    Public Function GetAllNTEDataInputs() As List(Of NTEDataInput) Implements IVendorDataService.GetAllNTEDataInputs
        Return Table(Of NTEDataInput).All()
    End Function

    Public Function AddOrUpdateVendorCommunicationTemplate(Template As VendorCommunicationTemplate) As Integer Implements IVendorDataService.AddOrUpdateVendorCommunicationTemplate
        If Template.ID = 0 Then Template.CreatedDate = Date.Now
        Template.LastModifiedDate = Date.Now
        Return Table(Of VendorCommunicationTemplate).Save(Template)
    End Function

    Public Function SaveObligationRedemptionPercentage(Percentage As ObligationRedemptionPercentage) As Integer Implements IVendorDataService.SaveObligationRedemptionPercentage
        Return Table(Of ObligationRedemptionPercentage).Save(Percentage)
    End Function

    Public Function AddVendorWicId(VendorID As Integer, WicId As String) As VendorWICIdHistory Implements IVendorDataService.AddVendorWicId
        Dim history As New VendorWICIdHistory With {.VendorID = VendorID, .VendorWICId = WicId, .CreatedDate = Date.Now}
        Table(Of VendorWICIdHistory).Save(history)
        Dim vendor = Table(Of Vendor).Find(VendorID)
        If vendor IsNot Nothing Then vendor.WicId = WicId
        Return history
    End Function

    Public Function HasOpenComplianceBuy(VendorID As Integer) As Boolean Implements IVendorDataService.HasOpenComplianceBuy
        Return Table(Of Investigation).Where(Function(i) i.VendorID = VendorID AndAlso i.ComplianceBuys IsNot Nothing).Any(Function(i) i.ComplianceBuys.Any(Function(c) Not c.CompletedByAppUserID.HasValue))
    End Function

    Public Function HasOpenInventoryAudit(VendorID As Integer) As Boolean Implements IVendorDataService.HasOpenInventoryAudit
        Dim investigationIDs = Table(Of Investigation).Where(Function(i) i.VendorID = VendorID).Select(Function(i) i.ID).ToList()
        Return Table(Of InventoryAudit).Where(Function(a) investigationIDs.Contains(a.InvestigationID)).Any(Function(a) Not a.CompletedByAppUserID.HasValue)
    End Function

    Public Function GetFoodBasketAnalysesByVendorID(VendorID As Integer) As List(Of FoodBasketAnalyses) Implements IVendorDataService.GetFoodBasketAnalysesByVendorID
        Return Table(Of FoodBasketAnalyses).Where(Function(a) a.VendorID = VendorID)
    End Function

    Public Function GetFoodBasketAnalysis(ID As Integer) As FoodBasketAnalyses Implements IVendorDataService.GetFoodBasketAnalysis
        Return Table(Of FoodBasketAnalyses).Find(ID)
    End Function

    Public Function GetPeerGroupAssignments(VendorID As Integer) As List(Of PeerGroupAssignment) Implements IVendorDataService.GetPeerGroupAssignments
        ' The vendor's assignments, with those the mass peer group update made (from their effective date).
        Return Table(Of PeerGroupAssignment).Where(Function(a) a.VendorID = VendorID).Concat(
            Table(Of VendorPeerGroupAssignment).Where(Function(a) a.VendorID = VendorID).
                Select(Function(a) New PeerGroupAssignment With {.VendorID = a.VendorID, .PeerGroupID = a.PeerGroupID, .StartDate = a.EffectiveDate, .EndDate = a.EndDate})).ToList()
    End Function

    Public Function SavePeerGroupAssignment(Assignment As PeerGroupAssignment) As Integer Implements IVendorDataService.SavePeerGroupAssignment
        Return Table(Of PeerGroupAssignment).Save(Assignment)
    End Function

    Public Function FindDuplicateOwners(FirstName As String, LastName As String) As List(Of DuplicateOwner) Implements IVendorDataService.FindDuplicateOwners
        Dim owners = Table(Of VendorOwner).Where(Function(o) String.Equals(If(o.Person?.FirstName, o.FirstName), FirstName, StringComparison.OrdinalIgnoreCase) AndAlso
                                                            String.Equals(If(o.Person?.LastName, o.LastName), LastName, StringComparison.OrdinalIgnoreCase))
        Return owners.Select(Function(o)
                                 Dim vendor = Table(Of Vendor).Where(Function(v) v.VendorOwners IsNot Nothing AndAlso v.VendorOwners.Any(Function(vo) vo.ID = o.ID)).FirstOrDefault()
                                 Return New DuplicateOwner With {.ID = o.ID, .FirstName = If(o.Person?.FirstName, o.FirstName), .LastName = If(o.Person?.LastName, o.LastName),
                                                                 .PhoneNumber = If(o.Phone?.Number, o.PhoneNumber), .VendorID = If(vendor Is Nothing, 0, vendor.ID), .VendorName = vendor?.Name}
                             End Function).ToList()
    End Function

    Public Function GetVendorOwner(ID As Integer) As VendorOwner Implements IVendorDataService.GetVendorOwner
        Return Table(Of VendorOwner).Find(ID)
    End Function

    Public Function SaveVendorAppealHearing(Hearing As VendorAppealHearing) As Integer Implements IVendorDataService.SaveVendorAppealHearing
        Return Table(Of VendorAppealHearing).Save(Hearing)
    End Function

    Public Function SavePeerGroup(Group As PeerGroup, Criteria As PeerGroupCriteria) As Integer Implements IVendorDataService.SavePeerGroup
        Table(Of PeerGroup).Save(Group)
        For Each old In Table(Of PeerGroupCriteria).Where(Function(c) c.PeerGroupID = Group.ID)
            Table(Of PeerGroupCriteria).Remove(old.ID)
        Next
        If Criteria IsNot Nothing Then
            Criteria.ID = 0
            Criteria.PeerGroupID = Group.ID
            Table(Of PeerGroupCriteria).Save(Criteria)
        End If
        Return Group.ID
    End Function

    Public Function SaveMonitoringVisit(Visit As MonitoringVisit) As Integer Implements IVendorDataService.SaveMonitoringVisit
        Return Table(Of MonitoringVisit).Save(Visit)
    End Function

    Public Function GetComplianceBuy(ID As Integer) As ComplianceBuy Implements IVendorDataService.GetComplianceBuy
        Return Table(Of ComplianceBuy).Find(ID)
    End Function

    Public Function SaveComplianceBuy(Buy As ComplianceBuy) As Integer Implements IVendorDataService.SaveComplianceBuy
        Dim previous = Table(Of ComplianceBuy).Find(Buy.ID)
        If previous IsNot Nothing AndAlso previous.ComplianceBuyDetails IsNot Nothing Then
            For Each detail In previous.ComplianceBuyDetails
                Table(Of ComplianceBuyDetail).Remove(detail.ID)
            Next
        End If
        If Buy.ComplianceBuyDetails IsNot Nothing Then
            For Each detail In Buy.ComplianceBuyDetails
                Table(Of ComplianceBuyDetail).Save(detail)
            Next
        End If
        Table(Of ComplianceBuy).Save(Buy)
        Dim investigation = Table(Of Investigation).Find(Buy.InvestigationID)
        If investigation IsNot Nothing Then
            If investigation.ComplianceBuys Is Nothing Then investigation.ComplianceBuys = New List(Of ComplianceBuy)
            investigation.ComplianceBuys.RemoveAll(Function(c) c.ID = Buy.ID)
            investigation.ComplianceBuys.Add(Buy)
            Table(Of Investigation).Save(investigation)
        End If
        Return Buy.ID
    End Function

    Public Function GetVendorDisqualification(ID As Integer) As VendorDisqualification Implements IVendorDataService.GetVendorDisqualification
        Return Table(Of VendorDisqualification).Find(ID)
    End Function

    Public Function GetVendorDisqualifications(VendorID As Integer) As List(Of VendorDisqualification) Implements IVendorDataService.GetVendorDisqualifications
        Return Table(Of VendorDisqualification).Where(Function(d) d.VendorID = VendorID)
    End Function

    Public Function SaveVendorDisqualification(Disqualification As VendorDisqualification) As Integer Implements IVendorDataService.SaveVendorDisqualification
        Dim vendor = Table(Of Vendor).Find(Disqualification.VendorID)
        If vendor Is Nothing Then Throw New FaultException("No vendor " & Disqualification.VendorID & ".")
        Dim authorization = vendor.CurrentVendorAuthorization
        If authorization IsNot Nothing Then
            authorization = If(Table(Of VendorAuthorization).Find(authorization.ID), authorization)
            authorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Disqualified
            authorization.ExpirationDate = If(Disqualification.IsPermanent OrElse Not Disqualification.EndDate.HasValue, Date.MaxValue.Date, Disqualification.EndDate.Value)
            Table(Of VendorAuthorization).Save(authorization)
            vendor.CurrentVendorAuthorization = authorization
            Disqualification.VendorAuthorizationID = authorization.ID
        End If
        Return Table(Of VendorDisqualification).Save(Disqualification)
    End Function

    Public Function SaveVendorRepresentative(Representative As VendorRepresentative) As Integer Implements IVendorDataService.SaveVendorRepresentative
        Return Table(Of VendorRepresentative).Save(Representative)
    End Function

    Public Sub SaveVendorAuthorizationStep([Step] As VendorAuthorizationStep) Implements IVendorDataService.SaveVendorAuthorizationStep
        Dim auth = Table(Of VendorAuthorization).Find([Step].VendorAuthorizationID)
        If auth Is Nothing Then Throw New FaultException("No vendor authorization " & [Step].VendorAuthorizationID & ".")
        If auth.VendorAuthorizationSteps Is Nothing Then auth.VendorAuthorizationSteps = New List(Of VendorAuthorizationStep)
        auth.VendorAuthorizationSteps.RemoveAll(Function(s) s.VendorAuthorizationStepID = [Step].VendorAuthorizationStepID)
        auth.VendorAuthorizationSteps.Add([Step])
        Table(Of VendorAuthorization).Save(auth)
    End Sub

    Public Function UPCExistsInMinimumInventoryDefinition(UPCID As Integer) As Boolean Implements IVendorDataService.UPCExistsInMinimumInventoryDefinition
        Return Table(Of VendorMinimumInventory).All().Any(Function(m) m.VendorMinimumInventoryDetails IsNot Nothing AndAlso m.VendorMinimumInventoryDetails.Any(Function(d) d.UPCID.GetValueOrDefault() = UPCID))
    End Function

    Public Function GetSanctionPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As SanctionFilter) As List(Of Sanction) Implements IVendorDataService.GetSanctionPage
        Return SortedPage(FindSanctions(Filter), SortFields, StartRecord, RecordCount)
    End Function

    Public Function GetSanctionCount(Filter As SanctionFilter) As Integer Implements IVendorDataService.GetSanctionCount
        Return FindSanctions(Filter).Count
    End Function

    Public Function GetSanctionTransactionPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As SanctionTransactionFilter) As List(Of SanctionTransaction) Implements IVendorDataService.GetSanctionTransactionPage
        Return SortedPage(FindSanctionPayments(Filter), SortFields, StartRecord, RecordCount)
    End Function

    Public Function GetSanctionTransactionCount(Filter As SanctionTransactionFilter) As Integer Implements IVendorDataService.GetSanctionTransactionCount
        Return FindSanctionPayments(Filter).Count
    End Function

    Public Sub LinkSanctionPayment(StateAccountingPreTransactionID As Integer, PaymentID As Integer) Implements IVendorDataService.LinkSanctionPayment
        Dim sanction = Table(Of Sanction).Where(Function(s) s.StateAccountingPreTransactionID = StateAccountingPreTransactionID).FirstOrDefault()
        If sanction Is Nothing Then Throw New FaultException("No sanction of state accounting pre-transaction " & StateAccountingPreTransactionID & ".")
        Dim payment = Table(Of SanctionTransaction).Find(PaymentID)
        If payment Is Nothing Then Throw New FaultException("No sanction payment " & PaymentID & ".")
        payment.SanctionID = sanction.ID
        sanction.BalanceDue -= payment.TransactionAmount
        AddSanctionHistory(sanction, payment, -payment.TransactionAmount)
    End Sub

    Public Sub UnlinkSanctionPayment(PaymentID As Integer) Implements IVendorDataService.UnlinkSanctionPayment
        Dim payment = Table(Of SanctionTransaction).Find(PaymentID)
        If payment Is Nothing Then Throw New FaultException("No sanction payment " & PaymentID & ".")
        Dim sanction = Table(Of Sanction).Find(payment.SanctionID)
        If sanction IsNot Nothing Then
            sanction.BalanceDue += payment.TransactionAmount
            sanction.TransactionHistory?.RemoveAll(Function(h) h.ID = PaymentID)
        End If
        payment.SanctionID = 0
    End Sub

    Public Function SaveSanctionTransaction(Transaction As SanctionToPayment) As Integer Implements IVendorDataService.SaveSanctionTransaction
        Dim sanction = Table(Of Sanction).Find(Transaction.SanctionID)
        If sanction Is Nothing Then Throw New FaultException("No sanction " & Transaction.SanctionID & ".")
        Dim stored As New SanctionTransaction With {.ID = Transaction.ID, .SanctionID = Transaction.SanctionID, .lkSanctionTransactionTypeID = Transaction.lkSanctionTransactionTypeID,
                                                    .TransactionDate = Transaction.TransactionDate, .TransactionAmount = Transaction.TransactionAmount,
                                                    .AdjustmentAmount = Transaction.AdjustmentAmount, .AdjustmentDate = Transaction.AdjustmentDate,
                                                    .IsPayment = Transaction.IsPayment, .IsClaimed = Transaction.IsClaimed, .Description = Transaction.Description}
        Table(Of SanctionTransaction).Save(stored)
        sanction.BalanceDue += stored.AdjustmentAmount
        AddSanctionHistory(sanction, stored, stored.AdjustmentAmount)
        Return stored.ID
    End Function

    Public Sub DeleteSanctionTransaction(TransactionID As Integer) Implements IVendorDataService.DeleteSanctionTransaction
        Dim transaction = Table(Of SanctionTransaction).Find(TransactionID)
        If transaction Is Nothing OrElse transaction.TransactionDeleted Then Return
        transaction.TransactionDeleted = True
        Dim sanction = Table(Of Sanction).Find(transaction.SanctionID)
        If sanction IsNot Nothing Then
            sanction.BalanceDue -= transaction.AdjustmentAmount
            sanction.TransactionHistory?.RemoveAll(Function(h) h.ID = TransactionID)
        End If
    End Sub

    Public Sub SaveSanctionScannedDocuments(Documents As List(Of SanctionScannedDocument)) Implements IVendorDataService.SaveSanctionScannedDocuments
        For Each document In If(Documents, New List(Of SanctionScannedDocument))
            Table(Of ScannedDocument).Save(document)
            Dim sanction = Table(Of Sanction).Find(document.SanctionID)
            If sanction IsNot Nothing Then sanction.HasScannedDocuments = True
        Next
    End Sub

    Public Sub SaveSanctionCommentThread(SanctionID As Integer, CommentThreadID As Integer) Implements IVendorDataService.SaveSanctionCommentThread
        Dim sanction = Table(Of Sanction).Find(SanctionID)
        If sanction Is Nothing Then Throw New FaultException("No sanction " & SanctionID & ".")
        sanction.CommentThreadID = CommentThreadID
    End Sub

    ''' <summary>The sanctions of the filter's type (vendor or participant), name and case number; only those still owing unless ViewAll.</summary>
    Private Shared Function FindSanctions(Filter As SanctionFilter) As List(Of Sanction)
        Dim f = If(Filter, New SanctionFilter)
        Dim nameParts = {f.VendorName, f.FirstName, f.LastName}.Where(Function(p) Not String.IsNullOrEmpty(p)).ToList()
        Return Table(Of Sanction).Where(Function(s) (s.VendorID.HasValue = (f.SanctionType = Sanction.SanctionType.Vendor)) AndAlso
                                                    (f.ViewAll OrElse s.BalanceDue <> 0) AndAlso
                                                    (String.IsNullOrEmpty(f.CaseNumber) OrElse s.CaseNumber = f.CaseNumber) AndAlso
                                                    nameParts.All(Function(p) s.Name IsNot Nothing AndAlso s.Name.IndexOf(p, StringComparison.OrdinalIgnoreCase) >= 0))
    End Function

    ''' <summary>The payments not deleted, of that date when given; only those not yet applied unless ViewAll.</summary>
    Private Shared Function FindSanctionPayments(Filter As SanctionTransactionFilter) As List(Of SanctionTransaction)
        Dim f = If(Filter, New SanctionTransactionFilter)
        Return Table(Of SanctionTransaction).Where(Function(t) t.IsPayment AndAlso Not t.TransactionDeleted AndAlso
                                                               (f.ViewAll OrElse t.SanctionID = 0) AndAlso
                                                               (Not f.TransactionDate.HasValue OrElse t.TransactionDate.Date = f.TransactionDate.Value.Date))
    End Function

    Private Shared Sub AddSanctionHistory(Sanction As Sanction, Transaction As SanctionTransaction, Amount As Decimal)
        If Sanction.TransactionHistory Is Nothing Then Sanction.TransactionHistory = New List(Of SanctionTransactionHistory)
        Sanction.TransactionHistory.Add(New SanctionTransactionHistory With {.ID = Transaction.ID, .SanctionID = Sanction.ID, .TransactionAmount = Amount,
                                                                             .TransactionDate = Transaction.TransactionDate, .AdjustmentAmount = Transaction.AdjustmentAmount,
                                                                             .AdjustmentDate = Transaction.AdjustmentDate, .IsPayment = Transaction.IsPayment,
                                                                             .lkSanctionTransactionTypeID = Transaction.lkSanctionTransactionTypeID, .Description = Transaction.Description})
    End Sub

    ''' <summary>The rows ordered by the sort fields (property names), then the page from StartRecord (counting from 0).</summary>
    Private Shared Function SortedPage(Of T)(Rows As IEnumerable(Of T), SortFields As List(Of SortDescription), StartRecord As Integer, RecordCount As Integer) As List(Of T)
        Return SortedBy(Rows, SortFields).Skip(StartRecord).Take(If(RecordCount > 0, RecordCount, Integer.MaxValue)).ToList()
    End Function

    Public Function GetVendorCommunication(ID As Integer) As VendorCommunication Implements IVendorDataService.GetVendorCommunication
        Return Table(Of VendorCommunication).Find(ID)
    End Function

    Public Function SaveVendorCommunication(Communication As VendorCommunication) As Integer Implements IVendorDataService.SaveVendorCommunication
        Return Table(Of VendorCommunication).Save(Communication)
    End Function

    Public Sub UpdateVendorCommunicationStatus(ID As Integer, Status As String) Implements IVendorDataService.UpdateVendorCommunicationStatus
        Dim communication = Table(Of VendorCommunication).Find(ID)
        If communication Is Nothing Then Throw New FaultException("No vendor communication " & ID & ".")
        communication.Status = Status
        Table(Of VendorCommunication).Save(communication)
    End Sub

    Public Function GetVendorAppealHearings(VendorID As Integer) As List(Of VendorAppealHearing) Implements IVendorDataService.GetVendorAppealHearings
        Return Table(Of VendorAppealHearing).Where(Function(h) h.VendorID = VendorID)
    End Function

    Public Function BeginVendorReauthorization(VendorID As Integer) As VendorAuthorization Implements IVendorDataService.BeginVendorReauthorization
        Dim vendor = Table(Of Vendor).Find(VendorID)
        If vendor Is Nothing Then Throw New FaultException("No vendor " & VendorID & ".")
        Dim authorization As New VendorAuthorization With {.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.ApprovalInProgress,
                                                           .EffectiveDate = Date.Today, .VendorAuthorizationSteps = New List(Of VendorAuthorizationStep)}
        Table(Of VendorAuthorization).Save(authorization)
        ' The reauthorization goes through the checklist of the current authorization again: its steps, not finished yet.
        Dim current = If(vendor.CurrentVendorAuthorization Is Nothing, Nothing, Table(Of VendorAuthorization).Find(vendor.CurrentVendorAuthorization.ID))
        If current IsNot Nothing AndAlso current.VendorAuthorizationSteps IsNot Nothing Then
            Dim lastStepID = Table(Of VendorAuthorization).All().Where(Function(a) a.VendorAuthorizationSteps IsNot Nothing).SelectMany(Function(a) a.VendorAuthorizationSteps).Select(Function(s) s.VendorAuthorizationStepID).DefaultIfEmpty(0).Max()
            For Each [step] In current.VendorAuthorizationSteps
                lastStepID += 1
                authorization.VendorAuthorizationSteps.Add(New VendorAuthorizationStep With {.VendorAuthorizationStepID = lastStepID, .VendorAuthorizationID = authorization.ID,
                    .SystemDefinedVendorAuthorizationStepID = [step].SystemDefinedVendorAuthorizationStepID, .SystemDefinedVendorAuthorizationStep = [step].SystemDefinedVendorAuthorizationStep,
                    .UserDefinedVendorAuthorizationStep = [step].UserDefinedVendorAuthorizationStep})
            Next
        End If
        vendor.ReauthorizationVendorAuthorization = authorization
        vendor.IsReAuthorizing = True
        Table(Of Vendor).Save(vendor)
        Return authorization
    End Function

    Public Function GetOpenMonitoringVisitCount(VendorID As Integer) As Integer Implements IVendorDataService.GetOpenMonitoringVisitCount
        Return Table(Of MonitoringVisit).Where(Function(m) m.VendorID = VendorID AndAlso (m.ClosedByAppUserID = 0 OrElse m.ReopenedDate > m.CompletedDate)).Count
    End Function

    Public Function GetUniqueParticipantsServed(VendorID As Integer) As Integer Implements IVendorDataService.GetUniqueParticipantsServed
        Return Table(Of FoodInstrument).Where(Function(f) f.VendorID.GetValueOrDefault() = VendorID AndAlso f.FamilyID.HasValue).Select(Function(f) f.FamilyID.Value).Distinct().Count()
    End Function

    Public Function GetCurrentPeerGroupAssignment(VendorID As Integer) As VendorPeerGroupAssignment Implements IVendorDataService.GetCurrentPeerGroupAssignment
        Return Table(Of VendorPeerGroupAssignment).Where(Function(a) a.VendorID = VendorID AndAlso Not a.EndDate.HasValue).OrderByDescending(Function(a) a.EffectiveDate).FirstOrDefault()
    End Function

    Public Function GetCountOfAllAuthorizedVendors(StateAgencyID As Integer) As Integer Implements IVendorDataService.GetCountOfAllAuthorizedVendors
        Dim agencies = Table(Of LocalAgency).Where(Function(l) l.StateAgencyID = StateAgencyID).Select(Function(l) l.ID).ToList()
        Return Table(Of Vendor).Where(Function(v) agencies.Contains(v.LocalAgencyID.GetValueOrDefault()) AndAlso v.CurrentVendorAuthorization IsNot Nothing AndAlso
                                           v.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized).Count
    End Function

    Public Sub SaveVendorPeerGroupAssignments(Assignments As List(Of VendorPeerGroupAssignment)) Implements IVendorDataService.SaveVendorPeerGroupAssignments
        For Each assignment In Assignments
            Dim vendorID = assignment.VendorID
            For Each current In Table(Of VendorPeerGroupAssignment).Where(Function(a) a.VendorID = vendorID AndAlso Not a.EndDate.HasValue)
                current.EndDate = assignment.EffectiveDate.AddDays(-1)
                Table(Of VendorPeerGroupAssignment).Save(current)
            Next
            Table(Of VendorPeerGroupAssignment).Save(assignment)
        Next
    End Sub

    Public Function GetVendorCountByPeerGroup(PeerGroupID As Integer) As Integer Implements IVendorDataService.GetVendorCountByPeerGroup
        ' The vendors whose current assignment (the mass update's or one made on the vendor's screen) is to that group.
        Return Table(Of VendorPeerGroupAssignment).Where(Function(a) a.PeerGroupID = PeerGroupID AndAlso Not a.EndDate.HasValue).Select(Function(a) a.VendorID).
            Union(Table(Of PeerGroupAssignment).Where(Function(a) a.PeerGroupID = PeerGroupID AndAlso a.StartDate.Date <= Date.Today AndAlso
                                                                   (Not a.EndDate.HasValue OrElse a.EndDate.Value.Date >= Date.Today)).Select(Function(a) a.VendorID)).Distinct().Count()
    End Function

    Public Function GetAssessedVendorViolationsForMonitorVisit(MonitoringVisitID As Integer) As List(Of VendorViolation) Implements IVendorDataService.GetAssessedVendorViolationsForMonitorVisit
        Return Table(Of VendorViolation).Where(Function(v) v.IsAssessed AndAlso v.MonitoringVisitID.GetValueOrDefault() = MonitoringVisitID)
    End Function

    Public Sub DeleteVendorViolationForMonitorVisit(MonitoringVisitID As Integer, VendorViolationID As Integer) Implements IVendorDataService.DeleteVendorViolationForMonitorVisit
        Dim violation = Table(Of VendorViolation).Find(VendorViolationID)
        If violation Is Nothing OrElse violation.MonitoringVisitID.GetValueOrDefault() <> MonitoringVisitID Then Throw New FaultException("Monitoring visit " & MonitoringVisitID & " found no vendor violation " & VendorViolationID & ".")
        Table(Of VendorViolation).Remove(VendorViolationID)
    End Sub

    Public Function GetTotalCurrentSanctionPoints(VendorID As Integer) As Integer Implements IVendorDataService.GetTotalCurrentSanctionPoints
        Dim total As Integer = 0
        For Each group In Table(Of VendorViolation).Where(Function(v) v.VendorID = VendorID AndAlso v.IsAssessed).GroupBy(Function(v) v.ViolationID)
            Dim violation = Table(Of Violation).Find(group.Key)
            If violation Is Nothing OrElse violation.ViolationPenalties Is Nothing OrElse violation.ViolationPenalties.Count = 0 Then Continue For
            Dim penalties = violation.ViolationPenalties.OrderBy(Function(p) p.Occurrence).ToList()
            Dim occurrence As Integer = 0
            For Each vendorViolation In group.OrderBy(Function(v) v.[Date])
                occurrence += 1
                If vendorViolation.[Date].AddMonths(violation.ReviewPeriod) < Date.Today Then Continue For
                Dim penalty = If(penalties.FirstOrDefault(Function(p) p.Occurrence = occurrence), penalties.Last())
                total += penalty.SanctionPoints.GetValueOrDefault()
            Next
        Next
        Return total
    End Function

    Public Function SearchPriceSurveys(Search As PriceSurveySearch) As List(Of PriceSurveySearchResult) Implements IVendorDataService.SearchPriceSurveys
        Dim surveys = Table(Of PriceSurvey).Where(Function(s) Not s.IsDeleted)
        If Search.DaysSinceLastFoodBasketAnalysis > 0 Then
            ' Only the vendors whose last food basket analysis (when it was made) is at least that many days old, or who never had one.
            Dim since As Date = Date.Today.AddDays(-Search.DaysSinceLastFoodBasketAnalysis)
            surveys = surveys.Where(Function(s) Not Table(Of FoodBasketAnalyses).Where(Function(a) a.VendorID = s.VendorID).Any(Function(a) a.CreatedDate.Date > since)).ToList()
        End If
        Dim standing = Function(s As PriceSurvey) As PriceSurvey.PriceSurveyStatusesDisplay
                           If s.PriceSurveyStatus IsNot Nothing AndAlso s.PriceSurveyStatus.Name IsNot Nothing AndAlso s.PriceSurveyStatus.Name.IndexOf("Denied", StringComparison.OrdinalIgnoreCase) >= 0 Then Return PriceSurvey.PriceSurveyStatusesDisplay.Denied
                           If s.PriceSurveyStatusID < PriceSurvey.SubmittedStatusID Then Return PriceSurvey.PriceSurveyStatusesDisplay.NotSubmitted
                           If s.EffectiveDate.Date > Date.Today Then Return PriceSurvey.PriceSurveyStatusesDisplay.Pending
                           Dim latest = surveys.Where(Function(o) o.VendorID = s.VendorID AndAlso o.PriceSurveyStatusID >= PriceSurvey.SubmittedStatusID AndAlso o.EffectiveDate.Date <= Date.Today AndAlso
                                                                  Not (o.PriceSurveyStatus IsNot Nothing AndAlso o.PriceSurveyStatus.Name IsNot Nothing AndAlso o.PriceSurveyStatus.Name.IndexOf("Denied", StringComparison.OrdinalIgnoreCase) >= 0)).
                                                OrderByDescending(Function(o) o.EffectiveDate).FirstOrDefault()
                           Return If(latest IsNot Nothing AndAlso latest.ID = s.ID, PriceSurvey.PriceSurveyStatusesDisplay.Active, PriceSurvey.PriceSurveyStatusesDisplay.Inactive)
                       End Function
        Dim results As New List(Of PriceSurveySearchResult)
        For Each s In surveys
            Dim vendor = Table(Of Vendor).Find(s.VendorID)
            If vendor Is Nothing Then Continue For
            If Search.VendorID <> 0 AndAlso s.VendorID <> Search.VendorID Then Continue For
            If Not String.IsNullOrEmpty(Search.VendorWicId) AndAlso vendor.WicId <> Search.VendorWicId Then Continue For
            If Search.LocalAgencyIds IsNot Nothing AndAlso Not Search.LocalAgencyIds.Contains(vendor.LocalAgencyID.GetValueOrDefault()) Then Continue For
            If Search.VendorAuthorizationStatusId <> 0 AndAlso (vendor.CurrentVendorAuthorization Is Nothing OrElse vendor.CurrentVendorAuthorization.VendorAuthorizationStatusID <> Search.VendorAuthorizationStatusId) Then Continue For
            If Search.PeerGroupId <> 0 AndAlso s.PeerGroupID.GetValueOrDefault() <> Search.PeerGroupId Then Continue For
            If Search.StoreTypeId <> 0 AndAlso vendor.VendorStoreTypeID <> Search.StoreTypeId Then Continue For
            If Search.EffectiveDateFrom <> Date.MinValue AndAlso s.EffectiveDate.Date < Search.EffectiveDateFrom.Date Then Continue For
            If Search.EffectiveDateTo <> Date.MinValue AndAlso s.EffectiveDate.Date > Search.EffectiveDateTo.Date Then Continue For
            If Search.SurveyDateFrom <> Date.MinValue AndAlso s.SurveyDate.Date < Search.SurveyDateFrom.Date Then Continue For
            If Search.SurveyDateTo <> Date.MinValue AndAlso s.SurveyDate.Date > Search.SurveyDateTo.Date Then Continue For
            If Search.DaysSinceLastPriceSurveySubmittal > 0 AndAlso (Date.Today - s.SurveyDate.Date).Days < Search.DaysSinceLastPriceSurveySubmittal Then Continue For
            Dim display = standing(s)
            If Search.PriceSurveyStatusDisplayValue <> PriceSurvey.PriceSurveyStatusesDisplay.All AndAlso display <> Search.PriceSurveyStatusDisplayValue Then Continue For
            results.Add(New PriceSurveySearchResult With {.ID = s.ID, .VendorID = s.VendorID, .SurveyDate = s.SurveyDate, .EffectiveDate = s.EffectiveDate,
                .ExpirationDate = s.ExpirationDate, .PriceSurveyStatusID = s.PriceSurveyStatusID, .PriceSurveyStatus = s.PriceSurveyStatus,
                .UploadFilename = s.UploadFilename, .PriceSurveyUpcs = s.PriceSurveyUpcs, .IsVendorSubmitted = s.IsVendorSubmitted,
                .IsVendorSubmittedDisplay = If(s.IsVendorSubmitted, "Yes", "No"), .VendorWicId = vendor.WicId, .VendorName = vendor.Name,
                .VendorStoreTypeId = vendor.VendorStoreTypeID, .VendorParentName = If(vendor.VendorParent Is Nothing, Nothing, vendor.VendorParent.Name),
                .PriceSurveyStatusDisplay = Tormevo.Framework.ExtensionMethods.StringValue(display)})
        Next
        Return results
    End Function

    Public Function SaveVendorRiskAnalysisFISetting(Setting As VendorRiskAnalysisFISetting) As Integer Implements IVendorDataService.SaveVendorRiskAnalysisFISetting
        Dim id = Table(Of VendorRiskAnalysisFISetting).Save(Setting)
        If Setting.VendorRiskAnalysisFISettingsToFoodInstrumentTypes IsNot Nothing Then Setting.VendorRiskAnalysisFISettingsToFoodInstrumentTypes.ForEach(Sub(t) t.VendorRiskAnalysisFISettingsID = id)
        Return id
    End Function

    Public Function GetVendorRiskAnalysisFITypes() As List(Of VendorRiskAnalysisFIType) Implements IVendorDataService.GetVendorRiskAnalysisFITypes
        Return Table(Of VendorRiskAnalysisFIType).All()
    End Function

    Public Function GetCurrentVendorRiskAnalysisFISetting() As VendorRiskAnalysisFISetting Implements IVendorDataService.GetCurrentVendorRiskAnalysisFISetting
        Return Table(Of VendorRiskAnalysisFISetting).Where(Function(s) s.EffectiveDate.Date <= Date.Today).OrderByDescending(Function(s) s.EffectiveDate).ThenByDescending(Function(s) s.ID).FirstOrDefault()
    End Function

    Public Function RunVendorRiskAnalysis(Filter As VendorHighRiskAnalysisFilter) As List(Of VendorToVendorRiskAnalysis) Implements IVendorDataService.RunVendorRiskAnalysis
        Dim settings = If(Filter.Settings, New VendorRiskAnalysisSetting())
        Dim agencies = Table(Of LocalAgency).Where(Function(l) l.StateAgencyID = Filter.StateID).Select(Function(l) l.ID).ToList()
        Dim score = Function(active As Boolean, threshold As Decimal?, weight As Decimal?, value As Decimal) As Decimal
                        Return If(active AndAlso threshold.HasValue AndAlso value >= threshold.Value, weight.GetValueOrDefault(), 0D)
                    End Function
        Dim rows As New List(Of VendorToVendorRiskAnalysis)
        For Each v In Table(Of Vendor).Where(Function(x) agencies.Contains(x.LocalAgencyID.GetValueOrDefault()))
            Dim vendorID = v.ID
            Dim statusID = If(v.CurrentVendorAuthorization Is Nothing, 0, v.CurrentVendorAuthorization.VendorAuthorizationStatusID)
            If Filter.ExcludeVendorStatusIDs IsNot Nothing AndAlso Filter.ExcludeVendorStatusIDs.Contains(statusID) Then Continue For
            If Filter.StoreTypeIDs IsNot Nothing AndAlso Filter.StoreTypeIDs.Count > 0 AndAlso Not Filter.StoreTypeIDs.Contains(v.VendorStoreTypeID) Then Continue For
            If Filter.GeographicAreaIDs IsNot Nothing AndAlso Filter.GeographicAreaIDs.Count > 0 AndAlso Not InGeographicAreas(v, Filter.GeographicAreaIDs) Then Continue For
            If Filter.FormulaSupplierIDs IsNot Nothing AndAlso Filter.FormulaSupplierIDs.Count > 0 AndAlso
                Not (v.CurrentVendorOperation IsNot Nothing AndAlso Filter.FormulaSupplierIDs.Contains(v.CurrentVendorOperation.FormulaSupplierID.GetValueOrDefault())) Then Continue For
            If Filter.PeerGroupIDs IsNot Nothing AndAlso Filter.PeerGroupIDs.Count > 0 Then
                Dim assignment = GetCurrentPeerGroupAssignment(vendorID)
                If assignment Is Nothing OrElse Not Filter.PeerGroupIDs.Contains(assignment.PeerGroupID) Then Continue For
            End If
            Dim investigations = Table(Of Investigation).Where(Function(x) x.VendorID = vendorID)
            Dim total = RiskIndicatorValues(v, Filter, settings, investigations).Sum(Function(i) score(i.Item1, i.Item2, i.Item3, i.Item4))
            rows.Add(New VendorToVendorRiskAnalysis With {.VendorID = vendorID, .Name = v.Name, .TotalHighRiskAssessment = total,
                .HighRiskFlag = settings.TotalRiskScoreThreshold.HasValue AndAlso total >= settings.TotalRiskScoreThreshold.Value,
                .UnderInvestigation = investigations.Any(Function(x) x.ClosedDate = Date.MinValue)})
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Each risk indicator of the settings (active, threshold, weight) with the vendor's value over the analysis period, from
    ''' the stored records: violations, investigations, monitoring visits, complaints, trainings, audits, the food instruments
    ''' paid to the vendor (amounts in dollars, shares in percent) and its owners' and corporation's other vendors.
    ''' </summary>
    Private Shared Function RiskIndicatorValues(v As Vendor, Filter As VendorHighRiskAnalysisFilter, s As VendorRiskAnalysisSetting, Investigations As List(Of Investigation)) As List(Of Tuple(Of Boolean, Decimal?, Decimal?, Decimal))
        Dim vendorID = v.ID
        Dim inPeriod = Function(d As Date?) d.HasValue AndAlso d.Value.Date >= Filter.StartDate.Date AndAlso d.Value.Date <= Filter.EndDate.Date
        Dim percent = Function(part As Decimal, whole As Decimal) If(whole = 0D, 0D, part * 100D / whole)
        Dim paidIn = Function(id As Integer) Table(Of FoodInstrument).Where(Function(f) f.VendorID.GetValueOrDefault() = id AndAlso f.PaidAmount.GetValueOrDefault() <> 0D AndAlso inPeriod(f.PaidDate))
        Dim paid = paidIn(vendorID)
        Dim volume = paid.Sum(Function(f) f.PaidAmount.Value)
        Dim average = If(paid.Count = 0, 0D, volume / paid.Count)
        Dim operation = v.CurrentVendorOperation
        Dim totalSales = If(operation Is Nothing, 0D, operation.ActualTotalSales.GetValueOrDefault())
        Dim snapSales = If(operation Is Nothing, 0D, operation.ActualSNAPSales.GetValueOrDefault())
        Dim zip = v.CurrentPhysicalAddress?.ZipCode
        Dim familyZip = Function(f As FoodInstrument) If(f.FamilyID.HasValue, Table(Of Family).Find(f.FamilyID.Value)?.PhysicalAddress?.ZipCode, Nothing)
        Dim outside = paid.Where(Function(f) familyZip(f) IsNot Nothing AndAlso familyZip(f) <> zip).ToList()
        Dim areaVolume = Table(Of Vendor).Where(Function(o) o.CurrentPhysicalAddress?.ZipCode = zip).Sum(Function(o) paidIn(o.ID).Sum(Function(f) f.PaidAmount.Value))
        Dim peerGroupID = If(New VendorService().GetCurrentPeerGroupAssignment(vendorID)?.PeerGroupID, 0)
        Dim peers = Table(Of VendorPeerGroupAssignment).Where(Function(a) peerGroupID <> 0 AndAlso a.PeerGroupID = peerGroupID AndAlso Not a.EndDate.HasValue).SelectMany(Function(a) paidIn(a.VendorID)).ToList()
        Dim peerAverage = If(peers.Count = 0, 0D, peers.Average(Function(f) f.PaidAmount.Value))
        Dim middle = Filter.StartDate.Date.AddDays((Filter.EndDate.Date - Filter.StartDate.Date).TotalDays / 2)
        Dim firstHalf = paid.Where(Function(f) f.PaidDate.Value.Date < middle).Sum(Function(f) f.PaidAmount.Value)
        Dim change = percent(volume - 2 * firstHalf, firstHalf)
        Dim serials = paid.Select(Function(f) f.SerialNumber).OrderBy(Function(n) n).ToList()
        Dim sameMostCommonPrice = If(paid.Count = 0, 0, paid.GroupBy(Function(f) f.PaidAmount.Value).Max(Function(g) g.Count()))
        Dim deviation = If(paid.Count = 0, 0D, CDec(Math.Sqrt(paid.Average(Function(f) CDbl((f.PaidAmount.Value - average) ^ 2)))))
        Dim belowMaximum = If(paid.Count = 0, 0D, paid.Average(Function(f) percent(f.ObligationAmount - f.PaidAmount.Value, f.ObligationAmount)))
        Dim formula = paid.Where(Function(f) f.FoodInstrumentDetails.Any(Function(d) If(d.FoodSubcategory, Table(Of FoodSubcategory).Find(d.FoodSubcategoryID))?.IsFormula = True)).ToList()
        Dim formulaAverage = If(formula.Count = 0, 0D, formula.Average(Function(f) f.PaidAmount.Value))
        Dim ownerIDs = If(v.VendorOwners, New List(Of VendorOwner)).Select(Function(o) o.ID).ToList()
        Dim violators = Table(Of VendorViolation).Where(Function(x) x.IsAssessed AndAlso x.VendorID <> vendorID).Select(Function(x) x.VendorID).Distinct().Select(Function(id) Table(Of Vendor).Find(id)).Where(Function(o) o IsNot Nothing).ToList()
        Dim trainings = Table(Of VendorTrainingEventHistory).Where(Function(t) t.VendorID = vendorID AndAlso t.Registered AndAlso Not t.Attended)
        Dim audits = Investigations.SelectMany(Function(i) If(i.InventoryAudits, New List(Of InventoryAudit))).Concat(Table(Of InventoryAudit).Where(Function(a) Investigations.Any(Function(i) i.ID = a.InvestigationID))).Select(Function(a) a.ID).Distinct().Count()
        Dim value = Function(active As Boolean, threshold As Decimal?, weight As Decimal?, measured As Decimal) Tuple.Create(active, threshold, weight, measured)
        Return New List(Of Tuple(Of Boolean, Decimal?, Decimal?, Decimal)) From {
            value(s.VendorWithSanctionsActive, s.VendorWithSanctionsThreshold, s.VendorWithSanctionsWeight, Table(Of VendorViolation).Where(Function(x) x.VendorID = vendorID AndAlso x.IsAssessed AndAlso inPeriod(x.[Date])).Count),
            value(s.RecordedInvestigationsActive, s.RecordedInvestigationsThreshold, s.RecordedInvestigationsWeight, Investigations.Where(Function(x) inPeriod(x.OpenedDate)).Count),
            value(s.MonitorVisitIssuesActive, s.MonitorVisitIssuesThreshold, s.MonitorVisitIssuesWeight, Table(Of MonitoringVisit).Where(Function(m) m.VendorID = vendorID AndAlso m.ctMonitoringVisitAssessmentID.HasValue AndAlso inPeriod(m.DateOfVisit)).Count),
            value(s.MultipleParticipantComplaintsActive, s.MultipleParticipantComplaintsThreshold, s.MultipleParticipantComplaintsWeight, Table(Of CustomerServiceIssue).Where(Function(c) If(c.CustomerServiceIssueComplainee?.VendorID, 0) = vendorID AndAlso inPeriod(c.IncidentDate)).Count),
            value(s.MissedTrainingActive, s.MissedTrainingThreshold, s.MissedTrainingWeight, trainings.Count),
            value(s.OccurencesWithInsufficientInventoryActive, s.OccurencesWithInsufficientInventoryThreshold, s.OccurencesWithInsufficientInventoryWeight, audits),
            value(s.NewVendorActive, s.NewVendorThreshold, s.NewVendorWeight, If(v.CurrentVendorAuthorization IsNot Nothing AndAlso inPeriod(v.CurrentVendorAuthorization.EffectiveDate), 1, 0)),
            value(s.RandomlySelectedActive, s.RandomlySelectedThreshold, s.RandomlySelectedWeight, New Random().Next(1, 101)),
            value(s.VolumeOfWICBusinessActive, s.VolumeOfWICBusinessThreshold, s.VolumeOfWICBusinessWeight, volume),
            value(s.HighVolumeOfWICBusinessActive, s.HighVolumeOfWICBusinessThreshold, s.HighVolumeOfWICBusinessWeight, volume),
            value(s.LowVolumeOfWICBusinessActive, s.LowVolumeOfWICBusinessThreshold, s.LowVolumeOfWICBusinessWeight, If(volume <= s.LowVolumeOfWICBusinessThreshold.GetValueOrDefault(), Decimal.MaxValue, 0D)),
            value(s.HighWICToTotalSalesRatioActive, s.HighWICToTotalSalesRatioThreshold, s.HighWICToTotalSalesRatioWeight, percent(volume, totalSales)),
            value(s.HighWICToSNAPRatioActive, s.HighWICToSNAPRatioThreshold, s.HighWICToSNAPRatioWeight, percent(volume, snapSales)),
            value(s.HighWICPlusSNAPToTotalSalesRatioActive, s.HighWICPlusSNAPToTotalSalesRatioThreshold, s.HighWICPlusSNAPToTotalSalesRatioWeight, percent(volume + snapSales, totalSales)),
            value(s.HighPercentOfGeographicAreasWICBusinessActive, s.HighPercentOfGeographicAreasWICBusinessThreshold, s.HighPercentOfGeographicAreasWICBusinessWeight, percent(volume, areaVolume)),
            value(s.CountOfSalesOutsideServiceAreaActive, s.CountOfSalesOutsideServiceAreaThreshold, s.CountOfSalesOutsideServiceAreaWeight, outside.Count),
            value(s.TotalSalesOutsideServiceAreaActive, s.TotalSalesOutsideServiceAreaThreshold, s.TotalSalesOutsideServiceAreaWeight, outside.Sum(Function(f) f.PaidAmount.Value)),
            value(s.HighPercentOfManualFoodInstrumentsActive, s.HighPercentOfManualFoodInstrumentsThreshold, s.HighPercentOfManualFoodInstrumentsWeight, percent(paid.Where(Function(f) f.ManualTemplateID.HasValue).Count, paid.Count)),
            value(s.HighPercentOfHighPricedChecksActive, s.HighPercentOfHighPricedChecksThreshold, s.HighPercentOfHighPricedChecksWeight, percent(paid.Where(Function(f) f.PaidAmount.Value >= f.ObligationAmount).Count, paid.Count)),
            value(s.RedeemedPriceHigherThanListPriceActive, s.RedeemedPriceHigherThanListPriceThreshold, s.RedeemedPriceHigherThanListPriceWeight, paid.Where(Function(f) f.PresentmentAmount.GetValueOrDefault() > f.ObligationAmount).Count),
            value(s.ExcessiveNumberOfCheckErrosActive, s.ExcessiveNumberOfCheckErrosThreshold, s.ExcessiveNumberOfCheckErrosWeight, Table(Of FoodInstrumentReconciliationException).Where(Function(e) e.PresentedVendorWicId.ToString() = v.WicId AndAlso inPeriod(e.ExceptionDate)).Count),
            value(s.ConsecutiveCheckNumbersActive, s.ConsecutiveCheckNumbersThreshold, s.ConsecutiveCheckNumbersWeight, Enumerable.Range(1, Math.Max(serials.Count - 1, 0)).Where(Function(i) serials(i) = serials(i - 1) + 1).Count),
            value(s.HighAverageinPeerGroupActive, s.HighAverageinPeerGroupThreshold, s.HighAverageinPeerGroupWeight, percent(average, peerAverage)),
            value(s.HighShelfPricesInPeerGroupActive, s.HighShelfPricesInPeerGroupThreshold, s.HighShelfPricesInPeerGroupWeight, percent(average - peerAverage, peerAverage)),
            value(s.HighAverageComparedToMARActive, s.HighAverageComparedToMARThreshold, s.HighAverageComparedToMARWeight, percent(volume, paid.Sum(Function(f) f.ObligationAmount))),
            value(s.HighPercentAtSamePriceActive, s.HighPercentAtSamePriceThreshold, s.HighPercentAtSamePriceWeight, percent(sameMostCommonPrice, paid.Count)),
            value(s.LowVarianceInPriceActive, s.LowVarianceInPriceThreshold, s.LowVarianceInPriceWeight, If(paid.Count = 0, 0D, 100D - percent(deviation, average))),
            value(s.LowVarianceComparedToMaxPriceActive, s.LowVarianceComparedToMaxPriceThreshold, s.LowVarianceComparedToMaxPriceWeight, If(paid.Count = 0, 0D, 100D - belowMaximum)),
            value(s.HighVarianceInFormulaPriceActive, s.HighVarianceInFormulaPriceThreshold, s.HighVarianceInFormulaPriceWeight, If(formula.Count = 0, 0D, percent(formula.Max(Function(f) f.PaidAmount.Value) - formula.Min(Function(f) f.PaidAmount.Value), formulaAverage))),
            value(s.InappropriateVolumeChangeActive, s.InappropriateVolumeChangeThreshold, s.InappropriateVolumeChangeWeight, Math.Abs(change)),
            value(s.HighIncreaseInVolumeOverTimeActive, s.HighIncreaseInVolumeOverTimeThreshold, s.HighIncreaseInVolumeOverTimeWeight, change),
            value(s.HighHealthRiskRedemptionActive, s.HighHealthRiskRedemptionThreshold, s.HighHealthRiskRedemptionWeight, paid.Where(Function(f) f.FamilyID.HasValue AndAlso Table(Of Individual).Where(Function(i) i.FamilyID = f.FamilyID.Value AndAlso i.IsHighRisk).Any()).Count),
            value(s.OwnershipsWithKnownViolatorsActive, s.OwnershipsWithKnownViolatorsThreshold, s.OwnershipsWithKnownViolatorsWeight, violators.Where(Function(o) If(o.VendorOwners, New List(Of VendorOwner)).Any(Function(vo) ownerIDs.Contains(vo.ID))).Count),
            value(s.AssociationsWithKnownViolatorsActive, s.AssociationsWithKnownViolatorsThreshold, s.AssociationsWithKnownViolatorsWeight, violators.Where(Function(o) v.VendorParentID.HasValue AndAlso o.VendorParentID.GetValueOrDefault() = v.VendorParentID.Value).Count)}
    End Function

    Public Function SaveVendorRiskAnalysis(Analysis As VendorRiskAnalysis) As Integer Implements IVendorDataService.SaveVendorRiskAnalysis
        Dim id = Table(Of VendorRiskAnalysis).Save(Analysis)
        For Each row In If(Analysis.VendorToVendorRiskAnalysis, New List(Of VendorToVendorRiskAnalysis))
            row.VendorRiskAnalysisID = id
            Table(Of VendorToVendorRiskAnalysis).Save(row)
        Next
        Return id
    End Function

    Public Sub CreateRiskAnalysisInvestigations(VendorRiskAnalysisID As Integer, VendorIDs As List(Of Integer), OpenedByAppUserID As Integer) Implements IVendorDataService.CreateRiskAnalysisInvestigations
        For Each vendorID In VendorIDs
            Dim id = vendorID
            ' Opened: status 1, the open case Investigation.GetExistingOpenInvestigation finds (a compliance buy joins it).
            Table(Of Investigation).Save(New Investigation With {.VendorID = id, .OpenedDate = Date.Today, .VendorRiskAnalysisID = VendorRiskAnalysisID, .CreatedByAppUserID = OpenedByAppUserID, .lkInvestigationStatusID = 1})
            For Each row In Table(Of VendorToVendorRiskAnalysis).Where(Function(r) r.VendorRiskAnalysisID = VendorRiskAnalysisID AndAlso r.VendorID = id)
                row.UnderInvestigation = True
                Table(Of VendorToVendorRiskAnalysis).Save(row)
            Next
        Next
    End Sub

    Public Function GetMassPeerGroupEvalList() As List(Of MassPeerGroupEvalItem) Implements IVendorDataService.GetMassPeerGroupEvalList
        Dim setting = Table(Of PeerGroupCriteriaSetting).All().OrderByDescending(Function(s) s.EffectiveDate).FirstOrDefault()
        Dim criteria = Table(Of PeerGroupCriteria).All()
        Dim inRange = Function(value As Decimal, min As Decimal, max As Decimal) value >= min AndAlso (max = 0D OrElse value <= max)
        Dim result As New List(Of MassPeerGroupEvalItem)
        For Each v In Table(Of Vendor).All()
            Dim vendorID = v.ID
            Dim operation = v.CurrentVendorOperation
            Dim sales = If(operation Is Nothing, 0D, operation.ActualTotalSales.GetValueOrDefault())
            Dim snapSales = If(operation Is Nothing, 0D, operation.ActualSNAPSales.GetValueOrDefault())
            Dim served = GetUniqueParticipantsServed(vendorID)
            Dim current = GetCurrentPeerGroupAssignment(vendorID)
            Dim ranked = (From c In criteria
                          Let met = If(setting Is Nothing, 0,
                                       If(setting.SalesVolumeActive AndAlso inRange(sales, c.SalesVolumeMinRange, c.SalesVolumeMaxRange), 1, 0) +
                                       If(setting.SNAPSalesActive AndAlso inRange(snapSales, c.SNAPSalesMinRange, c.SNAPSalesMaxRange), 1, 0) +
                                       If(setting.UniqueParticipantsServedActive AndAlso inRange(served, c.UniqueParticipantsServedMinRange, c.UniqueParticipantsServedMaxRange), 1, 0) +
                                       If(setting.StoreTypeActive AndAlso c.StoreTypes IsNot Nothing AndAlso c.StoreTypes.Contains(v.VendorStoreTypeID), 1, 0) +
                                       If(setting.HasScannersActive AndAlso operation IsNot Nothing AndAlso c.HasScanners.HasValue AndAlso c.HasScanners.Value = operation.HasScanningCapability, 1, 0) +
                                       If(setting.HasWICScannersActive AndAlso operation IsNot Nothing AndAlso c.HasWICScanners.HasValue AndAlso c.HasWICScanners.Value = operation.HasWICScanningCapability, 1, 0))
                          Order By met Descending, c.PeerGroupID
                          Select c.PeerGroupID).Distinct().ToList()
            Dim groupName = Function(id As Integer) As String
                             Dim group = Table(Of PeerGroup).Find(id)
                             Return If(group Is Nothing, Nothing, group.Name)
                         End Function
            Dim item As New MassPeerGroupEvalItem With {.VendorID = vendorID, .WicID = v.WicId, .VendorName = v.Name,
                .ParentOwner = If(v.VendorParent Is Nothing, Nothing, v.VendorParent.Name), .VendorsAnnualSales = sales, .VendorsNumberOfParticipantsServed = served,
                .Applicant = v.CurrentVendorAuthorization IsNot Nothing AndAlso v.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.ApprovalInProgress,
                .Enabled = True}
            If current IsNot Nothing Then
                item.CurrentPeerGroupID = current.PeerGroupID
                item.CurrentPeerGroupName = groupName(current.PeerGroupID)
                item.PeerGroupChangeDate = current.EffectiveDate
            End If
            If ranked.Count > 0 Then
                item.SuggestedPeerGroupID = ranked(0)
                item.SuggestedPeerGroupName = groupName(ranked(0))
            End If
            If ranked.Count > 1 Then
                item.NextBestPeerGroupID = ranked(1)
                item.NextBestPeerGroupName = groupName(ranked(1))
            End If
            result.Add(item)
        Next
        Return result
    End Function

    Public Function GetOverpaidFoodInstrument(FoodInstrumentID As Integer) As FoodInstrument Implements IVendorDataService.GetOverpaidFoodInstrument
        Return Table(Of FoodInstrument).Find(FoodInstrumentID)
    End Function

    Public Sub SaveFoodInstrumentOverpaymentComms(Notices As List(Of FoodInstrumentOverpaymentComm)) Implements IVendorDataService.SaveFoodInstrumentOverpaymentComms
        Notices.ForEach(Sub(n) Table(Of FoodInstrumentOverpaymentComm).Save(n))
    End Sub

    Public Function GetVendorFoodInstrumentOverpayments(StartDate As Date?, EndDate As Date?) As List(Of VendorPriceSurveyOverpayment) Implements IVendorDataService.GetVendorFoodInstrumentOverpayments
        Dim result As New List(Of VendorPriceSurveyOverpayment)
        Dim paid = Table(Of FoodInstrument).Where(Function(f) f.VendorID.HasValue AndAlso f.PaidAmount.GetValueOrDefault() <> 0D AndAlso f.PaidDate.HasValue AndAlso
                                                         (Not StartDate.HasValue OrElse f.PaidDate.Value.Date >= StartDate.Value.Date) AndAlso (Not EndDate.HasValue OrElse f.PaidDate.Value.Date <= EndDate.Value.Date))
        For Each byVendor In paid.GroupBy(Function(f) f.VendorID.Value)
            Dim vendor = Table(Of Vendor).Find(byVendor.Key)
            If vendor Is Nothing Then Continue For
            Dim surveys = Table(Of PriceSurvey).Where(Function(s) s.VendorID = vendor.ID AndAlso Not s.IsDeleted AndAlso s.PriceSurveyStatusID >= PriceSurvey.SubmittedStatusID)
            Dim items As New List(Of FoodInstrumentOverpayment)
            For Each fi In byVendor
                Dim paidDate = fi.PaidDate.Value
                Dim survey = surveys.Where(Function(s) s.EffectiveDate.Date <= paidDate.Date).OrderByDescending(Function(s) s.EffectiveDate).FirstOrDefault()
                If survey Is Nothing OrElse survey.PriceSurveyUpcs Is Nothing Then Continue For
                Dim value As Decimal = 0D
                For Each detail In If(fi.FoodInstrumentDetails, New List(Of FoodInstrumentDetail))
                    Dim subcategoryID = detail.FoodSubcategoryID
                    Dim prices = survey.PriceSurveyUpcs.Where(Function(u) u.FoodSubcategoryID = subcategoryID AndAlso u.SurveyPrice.HasValue).Select(Function(u) u.SurveyPrice.Value).ToList()
                    If prices.Count > 0 Then value += detail.Quantity * prices.Max()
                Next
                If fi.PaidAmount <= value Then Continue For
                Dim fiID = fi.ID
                Dim notices = Table(Of FoodInstrumentOverpaymentComm).Where(Function(n) n.FoodInstrumentID = fiID)
                items.Add(New FoodInstrumentOverpayment With {.ID = fi.ID, .FoodInstrumentID = fi.ID, .SerialNumber = fi.SerialNumber, .PaidDate = fi.PaidDate,
                                                               .PresentmentAmount = fi.PaidAmount, .AmountOverPS = fi.PaidAmount - value,
                                                               .CommunicationSent = If(notices.Any(Function(n) n.IsPrinted), "Yes", "No"),
                                                               .EmailSent = If(notices.Any(Function(n) n.IsEmailed), "Yes", "No")})
            Next
            If items.Count = 0 Then Continue For
            result.Add(New VendorPriceSurveyOverpayment With {.ID = vendor.ID, .Vendor = vendor, .Name = vendor.Name, .WicID = vendor.WicId,
                                                              .ContactEmailAddress = vendor.ContactEmailAddress, .ParentEmailAddress = vendor.ParentEmailAddress,
                                                              .MailingAddress1 = vendor.MailingAddress, .ctCommunicationPreferenceID = vendor.ctCommunicationPreferenceID.GetValueOrDefault(),
                                                              .StatusDisplay = vendor.StatusDisplay, .FoodInstrumentOverpaymentList = items,
                                                              .Overpayment = items.Sum(Function(i) i.AmountOverPS.GetValueOrDefault())})
        Next
        Return result
    End Function

    Public Function SearchComplianceBuyItems(VendorID As Integer?, StartDate As Date?, EndDate As Date?, Redeemed As Boolean, IsEBT As Boolean) As List(Of ComplianceBuySearchResult) Implements IVendorDataService.SearchComplianceBuyItems
        Dim within = Function(d As Date) (Not StartDate.HasValue OrElse d.Date >= StartDate.Value.Date) AndAlso (Not EndDate.HasValue OrElse d.Date <= EndDate.Value.Date)
        Dim participantName = Function(id As Integer) As String
                                  Dim participant = Table(Of MockParticipant).Find(id)
                                  Return If(participant Is Nothing, Nothing, participant.FullName)
                              End Function
        If IsEBT Then
            Return Table(Of EBTRedemptionTransaction).Where(Function(t) t.MockParticipantID <> 0 AndAlso (Not VendorID.HasValue OrElse t.VendorID = VendorID.Value) AndAlso
                                                                within(t.EBTTransactionDateTime) AndAlso (t.PaidAmount <> 0D) = Redeemed).
                Select(Function(t) New ComplianceBuySearchResult With {.ID = t.ID, .MockParticipantID = t.MockParticipantID, .MockParticipantName = participantName(t.MockParticipantID),
                                                                       .RedeemedDate = If(Redeemed, CType(t.PaidDate, Date?), Nothing), .Amount = t.PaidAmount,
                                                                       .FirstUseDate = t.FirstUseDate, .LastUseDate = t.LastUseDate}).ToList()
        End If
        Dim candidates = Table(Of FoodInstrument).Where(Function(f) f.MockParticipantID <> 0)
        If Redeemed Then
            candidates = candidates.Where(Function(f) f.PaidAmount.GetValueOrDefault() <> 0D AndAlso (Not VendorID.HasValue OrElse f.VendorID.GetValueOrDefault() = VendorID.Value) AndAlso within(f.PaidDate)).ToList()
        Else
            candidates = candidates.Where(Function(f) f.PaidAmount.GetValueOrDefault() = 0D AndAlso (Not EndDate.HasValue OrElse Not f.FirstUseDate.HasValue OrElse f.FirstUseDate.Value.Date <= EndDate.Value.Date) AndAlso
                                                       (Not StartDate.HasValue OrElse Not f.LastUseDate.HasValue OrElse f.LastUseDate.Value.Date >= StartDate.Value.Date)).ToList()
        End If
        Return candidates.Select(Function(f) New ComplianceBuySearchResult With {.ID = f.ID, .MockParticipantID = f.MockParticipantID, .MockParticipantName = participantName(f.MockParticipantID),
                                                                                .SerialNumber = f.SerialNumber, .RedeemedDate = If(Redeemed, f.PaidDate, Nothing),
                                                                                .Amount = If(Redeemed, f.PaidAmount, f.ObligationAmount), .FirstUseDate = f.FirstUseDate, .LastUseDate = f.LastUseDate}).ToList()
    End Function

    Public Function GetMockParticipantDatesToSpend(MockParticipantID As Integer) As List(Of Tuple(Of Date, Date)) Implements IVendorDataService.GetMockParticipantDatesToSpend
        Return Table(Of FoodInstrument).Where(Function(f) f.MockParticipantID = MockParticipantID AndAlso f.FirstUseDate.HasValue AndAlso f.LastUseDate.HasValue AndAlso f.LastUseDate.Value.Date >= Date.Today).
            Select(Function(f) Tuple.Create(f.FirstUseDate.Value.Date, f.LastUseDate.Value.Date)).Distinct().OrderBy(Function(t) t.Item1).ToList()
    End Function

    Public Function GetLatestMockParticipantCardIssuance(MockParticipantID As Integer) As CardIssuance Implements IVendorDataService.GetLatestMockParticipantCardIssuance
        Dim participant = Table(Of MockParticipant).Find(MockParticipantID)
        If participant Is Nothing Then Return Nothing
        Dim deactivated = Table(Of CardDeactivation).Where(Function(d) d.CardIssuance IsNot Nothing).Select(Function(d) d.CardIssuance.ID).ToList()
        Dim card = Table(Of CardIssuance).Where(Function(c) c.FamilyID = participant.FamilyID AndAlso Not c.FosterIndividualID.HasValue).LastOrDefault()
        Return If(card IsNot Nothing AndAlso Not deactivated.Contains(card.ID), card, Nothing)
    End Function

    Public Function IssueMockParticipantCard(CardNumber As String, MockParticipantID As Integer, ProductTypeID As Integer, IssuedByAppUserID As Integer) As CardIssuance Implements IVendorDataService.IssueMockParticipantCard
        Dim participant = Table(Of MockParticipant).Find(MockParticipantID)
        If participant Is Nothing Then Throw New FaultException("No mock participant " & MockParticipantID & ".")
        If Not Table(Of Product).Where(Function(p) p.ProductTypeID = ProductTypeID AndAlso p.Active).Any() Then Return Nothing
        Dim issuance As New CardIssuance With {.CardNumber = CardNumber, .FamilyID = participant.FamilyID, .ClinicID = participant.ClinicID, .IssueDate = Date.Today,
                                               .CardHolderName = participant.FullName, .CreatedByAppUserID = IssuedByAppUserID}
        Table(Of CardIssuance).Save(issuance)
        Return issuance
    End Function

    Public Function GetUpcPriceSurveyStatistics(UPCID As Integer) As UpcPriceSurveyStatistics Implements IVendorDataService.GetUpcPriceSurveyStatistics
        Dim upc = Table(Of UPC).Find(UPCID)
        If upc Is Nothing Then Throw New FaultException("No UPC " & UPCID & ".")
        Dim upcsByCode = Table(Of UPC).All().Where(Function(u) u.Code IsNot Nothing).GroupBy(Function(u) u.Code).ToDictionary(Function(g) g.Key, Function(g) g.First())
        Dim surveys = Table(Of PriceSurvey).Where(Function(s) Not s.IsDeleted AndAlso s.PriceSurveyStatusID >= PriceSurvey.SubmittedStatusID)
        Dim lines = surveys.Where(Function(s) s.PriceSurveyUpcs IsNot Nothing).SelectMany(Function(s) s.PriceSurveyUpcs.Select(Function(l) Tuple.Create(s.ID, l))).ToList()
        Dim perUnit = Function(l As PriceSurveyUpc) As Decimal?
                          Dim lineUpc As UPC = Nothing
                          If l.UpcCode Is Nothing OrElse Not upcsByCode.TryGetValue(l.UpcCode, lineUpc) OrElse Not l.SurveyPrice.HasValue OrElse lineUpc.PackageSize.GetValueOrDefault() <= 0 Then Return Nothing
                          Return l.SurveyPrice.Value / lineUpc.PackageSize.Value
                      End Function
        Dim average = Function(values As IEnumerable(Of Decimal?)) As Decimal?
                          Dim known = values.Where(Function(v) v.HasValue).Select(Function(v) v.Value).ToList()
                          Return If(known.Count = 0, CType(Nothing, Decimal?), known.Average())
                      End Function
        Dim own = lines.Where(Function(t) t.Item2.UpcCode = upc.Code).ToList()
        Dim categoryID = If(upc.FoodSubcategory Is Nothing, CType(Nothing, Integer?), upc.FoodSubcategory.FoodCategoryID)
        Dim others = lines.Where(Function(t) t.Item2.UpcCode <> upc.Code).ToList()
        Dim subcategoryOf = Function(l As PriceSurveyUpc) As FoodSubcategory
                                Return Table(Of FoodSubcategory).Find(l.FoodSubcategoryID)
                            End Function
        Dim detail = Table(Of RebateContract).All().Where(Function(c) c.RebateContractDetails IsNot Nothing).SelectMany(Function(c) c.RebateContractDetails).
            Where(Function(d) d.UPCID = UPCID).OrderByDescending(Function(d) d.EffectiveStartDate).FirstOrDefault()
        Return New UpcPriceSurveyStatistics With {
            .NumberOfPriceSurveysSubmitted = surveys.Count,
            .NumberOfPriceSurveysWithUpc = own.Select(Function(t) t.Item1).Distinct().Count(),
            .NumberOfPriceSurveysContainingUpcPrice = own.Where(Function(t) t.Item2.SurveyPrice.HasValue).Select(Function(t) t.Item1).Distinct().Count(),
            .AveragePrice = average(own.Select(Function(t) t.Item2.SurveyPrice)),
            .AveragePricePerUnit = average(own.Select(Function(t) perUnit(t.Item2))),
            .AveragePricePerUnitOfOtherItemsInSubcategory = average(others.Where(Function(t) t.Item2.FoodSubcategoryID = upc.FoodSubcategoryID).Select(Function(t) perUnit(t.Item2))),
            .AveragePricePerUnitOfOtherItemsInCategory = If(categoryID.HasValue, average(others.Where(Function(t)
                                                                                                          Dim subcategory = subcategoryOf(t.Item2)
                                                                                                          Return subcategory IsNot Nothing AndAlso subcategory.FoodCategoryID = categoryID.Value
                                                                                                      End Function).Select(Function(t) perUnit(t.Item2))), Nothing),
            .WholesalePrice = If(detail Is Nothing, CType(Nothing, Decimal?), detail.WholeSaleAmount)}
    End Function

    Public Function GetPriceSurveyCascadeVendors(PeerGroupID As Integer, VendorID As Integer, EffectiveDate As Date?) As List(Of VendorSearchResult) Implements IVendorDataService.GetPriceSurveyCascadeVendors
        Dim vendorIDs = Table(Of VendorPeerGroupAssignment).Where(Function(a) a.PeerGroupID = PeerGroupID AndAlso Not a.EndDate.HasValue AndAlso a.VendorID <> VendorID).Select(Function(a) a.VendorID).Distinct().ToList()
        Dim result As New List(Of VendorSearchResult)
        For Each peerVendorID In vendorIDs
            Dim v = Table(Of Vendor).Find(peerVendorID)
            If v Is Nothing Then Continue For
            Dim hasSurvey = EffectiveDate.HasValue AndAlso Table(Of PriceSurvey).Where(Function(s) s.VendorID = peerVendorID AndAlso Not s.IsDeleted AndAlso s.EffectiveDate.Date = EffectiveDate.Value.Date).Any()
            Dim address = v.CurrentPhysicalAddress
            result.Add(New VendorSearchResult With {.ID = v.ID, .VendorID = v.ID, .Name = v.Name, .WicID = v.WicId, .SNAPID = v.VendorSNAPId, .IsEligibleForPriceSurveyCascade = Not hasSurvey,
                                                    .Address1 = If(address Is Nothing, Nothing, address.StreetAddress1), .City = If(address Is Nothing, Nothing, address.City),
                                                    .StateName = If(address Is Nothing OrElse address.State Is Nothing, Nothing, address.State.Name), .ZipCode = If(address Is Nothing, Nothing, address.ZipCode)})
        Next
        Return result
    End Function

    Public Function GetUPCsByCodes(Codes As List(Of String)) As List(Of UPC) Implements IVendorDataService.GetUPCsByCodes
        Return Table(Of UPC).Where(Function(u) u.Code IsNot Nothing AndAlso Codes.Contains(u.Code))
    End Function

    Public Sub ApplySanctionDisqualifications(AsOf As Date) Implements IVendorDataService.ApplySanctionDisqualifications
        For Each individualID In SanctionedIndividualIDsInForce(AsOf)
            Dim individual = Table(Of Individual).Find(individualID)
            If individual Is Nothing OrElse individual.IsSanctionDisqualified Then Continue For
            individual.IsSanctionDisqualified = True
            Table(Of Individual).Save(individual)
        Next
    End Sub

    Public Sub RemoveEndedSanctionDisqualifications(AsOf As Date) Implements IVendorDataService.RemoveEndedSanctionDisqualifications
        Dim inForce = SanctionedIndividualIDsInForce(AsOf)
        For Each individual In Table(Of Individual).Where(Function(i) i.IsSanctionDisqualified AndAlso Not inForce.Contains(i.ID))
            individual.IsSanctionDisqualified = False
            Table(Of Individual).Save(individual)
        Next
    End Sub

    ''' <summary>The individuals named in case sanctions in force on that day: notified by then and not past the estimated term date (when it is a date).</summary>
    Private Function SanctionedIndividualIDsInForce(AsOf As Date) As List(Of Integer)
        Dim termEnded = Function(s As CaseSanction) As Boolean
                            Dim term As Date
                            Return Date.TryParse(s.EstTermDate, term) AndAlso term.Date < AsOf.Date
                        End Function
        Dim sanctions = Table(Of CaseSanction).Where(Function(s) s.NotificationDate.HasValue AndAlso s.NotificationDate.Value.Date <= AsOf.Date AndAlso Not termEnded(s)).Select(Function(s) s.ID).ToList()
        Return Table(Of SanctionedIndividual).Where(Function(i) sanctions.Contains(i.CaseSanctionID)).Select(Function(i) i.IndividualID).Distinct().ToList()
    End Function

End Class
