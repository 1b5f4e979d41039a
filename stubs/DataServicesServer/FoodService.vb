''' <summary>
''' Stand-in for the food service: food records kept in the store, and an EBT host of its own that
''' keeps the accounts (EBAs) and current cards by family identifier and takes farmers' market and
''' formula benefits only for an account it has.
''' </summary>
Public Class FoodService
    Implements IFoodDataService

    Public Function GetFoodCategory(FoodCategoryID As Integer) As FoodCategory Implements IFoodDataService.GetFoodCategory
        Return Table(Of FoodCategory).Find(FoodCategoryID)
    End Function

    Public Function GetUpcsBySubcategoryID(FoodSubcategoryID As Integer, PackageTypesOnly As Boolean) As List(Of UPC) Implements IFoodDataService.GetUpcsBySubcategoryID
        Return Table(Of UPC).Where(Function(u) u.FoodSubcategoryID = FoodSubcategoryID AndAlso (Not PackageTypesOnly OrElse u.lkPackageTypeID.HasValue))
    End Function

    Public Function AddOrUpdateUpc(Upc As UPC) As Integer Implements IFoodDataService.AddOrUpdateUpc
        Return Table(Of UPC).Save(Upc)
    End Function

    Public Function GetProductByFoodSubCategoryID(FoodSubcategoryID As Integer) As Product Implements IFoodDataService.GetProductByFoodSubCategoryID
        Return Table(Of Product).Where(Function(p) p.FoodSubcategoryID.GetValueOrDefault() = FoodSubcategoryID).FirstOrDefault()
    End Function

    Public Function GetMostRecentFIbyFamilyID(FamilyID As Integer, RangeFrom As Date, RangeTo As Date) As FoodInstrument Implements IFoodDataService.GetMostRecentFIbyFamilyID
        Return Table(Of FoodInstrument).Where(Function(fi) fi.FamilyID.GetValueOrDefault() = FamilyID AndAlso fi.FirstUseDate.HasValue AndAlso fi.FirstUseDate.Value <= RangeTo AndAlso fi.LastUseDate.HasValue AndAlso fi.LastUseDate.Value >= RangeFrom).
            OrderBy(Function(fi) fi.LastUseDate).LastOrDefault()
    End Function

    Public Function GetParticipationMonthsInRange(FromMonth As Integer, FromYear As Integer, ToMonth As Integer, ToYear As Integer) As List(Of ParticipationMonth) Implements IFoodDataService.GetParticipationMonthsInRange
        Dim first As New Date(FromYear, FromMonth, 1), last As New Date(ToYear, ToMonth, 1)
        Return Table(Of ParticipationMonth).Where(Function(m) m.StartDate >= first AndAlso m.StartDate < last.AddMonths(1))
    End Function

    Public Function GetParticipationsByIndividualID(IndividualID As Integer) As List(Of Participation) Implements IFoodDataService.GetParticipationsByIndividualID
        Return Table(Of Participation).Where(Function(p) p.IndividualID = IndividualID)
    End Function

    Public Function GetManualTemplate(ID As Integer) As ManualTemplate Implements IFoodDataService.GetManualTemplate
        Return Table(Of ManualTemplate).Find(ID)
    End Function

    Public Function GetFoodByFoodClassification(FoodClassificationID As Integer) As List(Of Food) Implements IFoodDataService.GetFoodByFoodClassification
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID)
    End Function

    Public Function GetFoodClassification(WicCategoryID As Integer, FoodAgeCategoryID As Integer, FormulaGivenAmountID As Integer, IsMotherOfMultiples As Boolean) As FoodClassification Implements IFoodDataService.GetFoodClassification
        Return Table(Of FoodClassification).Where(Function(c) c.ctWicCategoryID = WicCategoryID AndAlso c.ctFoodAgeCategoryID = FoodAgeCategoryID AndAlso c.ctFormulaGivenAmountID = FormulaGivenAmountID AndAlso c.IsMotherOfMultiples = IsMotherOfMultiples).FirstOrDefault()
    End Function

    Public Function CreateOrUpdateEBA(Request As EBTUpdateEBARequest) As EBTResponseMessage Implements IFoodDataService.CreateOrUpdateEBA
        If String.IsNullOrEmpty(Request.FamilyIdentifier) Then Return Answer("NoFamilyIdentifier")
        EBTAccounts(Request.FamilyIdentifier) = Request
        Return Answer(Nothing)
    End Function

    Public Function IssueEBTCard(Request As EBTCardIssuanceRequest) As EBTResponseMessage Implements IFoodDataService.IssueEBTCard
        If Not EBTAccounts.ContainsKey(If(Request.FamilyIdentifier, "")) Then Return Answer("NoAccount")
        EBTCards(Request.FamilyIdentifier) = Date.Now
        ' The issued card is kept for the card lists: a farmers' market card when the identifier is a
        ' stored FMNP account, else an EBT card; the foster child's own when the holder is a foster child.
        Dim holder = If(Request.IndividualID.HasValue, Table(Of Individual).Find(Request.IndividualID.Value), Nothing)
        Dim fosterID = If(holder IsNot Nothing AndAlso holder.IsFosterChild, Request.IndividualID, Nothing)
        Dim guardian = If(Request.ParentGuardianCareTakerID.HasValue, New FamilyService().GetParentGuardianCareTaker(Request.ParentGuardianCareTakerID.Value), Nothing)
        Dim proxy = If(Request.ProxyID.HasValue, Table(Of Proxy).Find(Request.ProxyID.Value), Nothing)
        Dim holderName = If(guardian IsNot Nothing, guardian.FullName, If(proxy IsNot Nothing, proxy.FirstName & " " & proxy.LastName, If(holder Is Nothing, Nothing, holder.FullName)))
        If Table(Of FarmersMarketEBANumber).Where(Function(n) String.Equals(n.FMNPAccountNumber, Request.FamilyIdentifier, StringComparison.OrdinalIgnoreCase)).Any() Then
            Table(Of FarmersMarketCardIssuance).Save(New FarmersMarketCardIssuance With {.CardNumber = Request.CardNumber, .FamilyID = Request.FamilyID, .FosterIndividualID = fosterID, .CardHolderName = holderName,
                                                                                  .ParentGuardianCareTaker = guardian, .ParentGuardianCareTakerID = Request.ParentGuardianCareTakerID, .Proxy = proxy, .CreatedDate = Date.Now})
        Else
            Table(Of CardIssuance).Save(New CardIssuance With {.CardNumber = Request.CardNumber, .FamilyID = Request.FamilyID, .FosterIndividualID = fosterID, .CardHolderName = holderName, .ClinicID = Request.ClinicID, .IssueDate = Date.Today, .CardTypeAssociationID = 1,
                                                               .ParentGuardianCareTaker = guardian, .ParentGuardianCareTakerID = Request.ParentGuardianCareTakerID, .Proxy = proxy, .ProxyID = Request.ProxyID, .CreatedDate = Date.Now})
        End If
        Return Answer(Nothing)
    End Function

    Public Function ReplaceEBTCard(Request As EBTCardReplacementRequest) As EBTResponseMessage Implements IFoodDataService.ReplaceEBTCard
        ' The old card's issuance is deactivated for the reason given, and the new card is kept for the same holder.
        Dim old As CardIssuance = Table(Of CardIssuance).Find(Request.CardIssuanceID)
        If Not EBTCards.ContainsKey(If(Request.FamilyIdentifier, "")) OrElse old Is Nothing Then Return Answer("NoCard")
        EBTCards(Request.FamilyIdentifier) = Date.Now
        UpdateEBTCardStatus(New EBTUpdateCardStatusRequest With {.CardNumber = Request.CardNumber, .CardIssuanceID = old.ID, .DeactivateReasonID = Request.DeactivateReasonID})
        Table(Of CardIssuance).Save(New CardIssuance With {.CardNumber = Request.NewCardNumber, .FamilyID = old.FamilyID, .FosterIndividualID = old.FosterIndividualID, .CardHolderName = old.CardHolderName, .ClinicID = Request.ClinicID, .IssueDate = Date.Today,
                                                           .CardTypeAssociationID = old.CardTypeAssociationID, .ParentGuardianCareTaker = old.ParentGuardianCareTaker, .ParentGuardianCareTakerID = old.ParentGuardianCareTakerID, .Proxy = old.Proxy, .ProxyID = old.ProxyID, .CreatedDate = Date.Now})
        Return Answer(Nothing)
    End Function

    Public Function ReplaceEBTFarmersMarketCard(Request As EBTCardReplacementRequest) As EBTResponseMessage Implements IFoodDataService.ReplaceEBTFarmersMarketCard
        ' As ReplaceEBTCard, for the farmers' market card of that issuance.
        Dim old As FarmersMarketCardIssuance = Table(Of FarmersMarketCardIssuance).Find(Request.CardIssuanceID)
        If Not EBTCards.ContainsKey(If(Request.FamilyIdentifier, "")) OrElse old Is Nothing Then Return Answer("NoCard")
        EBTCards(Request.FamilyIdentifier) = Date.Now
        UpdateEBTFarmersMarketCardStatus(New EBTUpdateCardStatusRequest With {.CardNumber = Request.CardNumber, .CardIssuanceID = old.ID, .DeactivateReasonID = Request.DeactivateReasonID})
        Table(Of FarmersMarketCardIssuance).Save(New FarmersMarketCardIssuance With {.CardNumber = Request.NewCardNumber, .FamilyID = old.FamilyID, .FosterIndividualID = old.FosterIndividualID, .CardHolderName = old.CardHolderName,
                                                                              .ParentGuardianCareTaker = old.ParentGuardianCareTaker, .ParentGuardianCareTakerID = old.ParentGuardianCareTakerID, .Proxy = old.Proxy, .CreatedDate = Date.Now})
        Return Answer(Nothing)
    End Function

    Public Function UnlockEBTCardPIN(Request As EBTUnlockPINRequest) As EBTResponseMessage Implements IFoodDataService.UnlockEBTCardPIN
        Return Answer(If(EBTCards.ContainsKey(If(Request.FamilyIdentifier, "")), Nothing, "NoCard"))
    End Function

    Public Function UpdateEBTCardStatus(Request As EBTUpdateCardStatusRequest) As EBTResponseMessage Implements IFoodDataService.UpdateEBTCardStatus
        ' Deactivates the issued card: the deactivation is kept with the issuance and its reason.
        Dim issuance As CardIssuance = Table(Of CardIssuance).Find(Request.CardIssuanceID)
        If issuance Is Nothing Then Return Answer("NoCard")
        Table(Of CardDeactivation).Save(New CardDeactivation With {.FamilyID = issuance.FamilyID, .CardIssuance = issuance, .lkDeactivateReasonID = Request.DeactivateReasonID, .DeactivateReason = LookupTable(Of Lookup.DeactivateReason).Find(Request.DeactivateReasonID),
                                                                   .CardNumberAsReturnedByEBTSystem = If(Request.CardNumber, issuance.CardNumber), .CardHolderName = issuance.CardHolderName})
        Return Answer(Nothing)
    End Function

    Public Function UpdateEBTFarmersMarketCardStatus(Request As EBTUpdateCardStatusRequest) As EBTResponseMessage Implements IFoodDataService.UpdateEBTFarmersMarketCardStatus
        Dim issuance As FarmersMarketCardIssuance = Table(Of FarmersMarketCardIssuance).Find(Request.CardIssuanceID)
        If issuance Is Nothing Then Return Answer("NoCard")
        Table(Of FarmersMarketCardDeactivation).Save(New FarmersMarketCardDeactivation With {.FamilyID = issuance.FamilyID, .FarmersMarketCardIssuanceID = issuance.ID, .lkDeactivateReasonID = Request.DeactivateReasonID, .DeactivateReason = LookupTable(Of Lookup.DeactivateReason).Find(Request.DeactivateReasonID),
                                                                                           .CardNumberAsReturnedByEBTSystem = If(Request.CardNumber, issuance.CardNumber), .CardHolderName = issuance.CardHolderName})
        Return Answer(Nothing)
    End Function

    Public Function DeactivateEBTCardLocalOnly(Request As EBTUpdateCardStatusRequest) As Integer Implements IFoodDataService.DeactivateEBTCardLocalOnly
        ' Records the deactivation here only (the EBT host is not told); answers the deactivation's ID, 0 when the issuance is unknown.
        Dim issuance As CardIssuance = Table(Of CardIssuance).Find(Request.CardIssuanceID)
        If issuance Is Nothing Then Return 0
        Return Table(Of CardDeactivation).Save(New CardDeactivation With {.FamilyID = issuance.FamilyID, .CardIssuance = issuance, .lkDeactivateReasonID = Request.DeactivateReasonID, .DeactivateReason = LookupTable(Of Lookup.DeactivateReason).Find(Request.DeactivateReasonID),
                                                                          .CardNumberAsReturnedByEBTSystem = If(Request.CardNumber, issuance.CardNumber), .CardHolderName = issuance.CardHolderName})
    End Function

    Public Function GetCardIssuances(Filter As EBTCardIssuanceFilter) As CardIssuanceHistory(Of CardIssuance, CardDeactivation) Implements IFoodDataService.GetCardIssuances
        ' The family's (or foster child's) EBT cards (not its ID cards): those still active with their numbers, and the deactivations.
        Dim issued = Table(Of CardIssuance).Where(Function(i) i.FamilyID = Filter.FamilyID AndAlso Nullable.Equals(i.FosterIndividualID, Filter.FosterIndividualID) AndAlso i.CardTypeAssociationID <> CardIssuance.IDCardTypeAssociationID)
        Dim issuedIDs = issued.Select(Function(i) i.ID).ToList()
        Dim deactivations = Table(Of CardDeactivation).Where(Function(d) d.CardIssuance IsNot Nothing AndAlso issuedIDs.Contains(d.CardIssuance.ID))
        Dim deactivatedIDs = deactivations.Select(Function(d) d.CardIssuance.ID).ToList()
        Dim history As New CardIssuanceHistory(Of CardIssuance, CardDeactivation)
        If Filter.IncludeCardIssuances Then history.CardIssuances = issued.Where(Function(i) Not deactivatedIDs.Contains(i.ID)).Select(Function(i) Tuple.Create(i.CardNumber, i)).ToList()
        If Filter.IncludeCardDeactivations Then history.CardDeactivations = deactivations
        Return history
    End Function

    Public Function GetFarmersMarketCardIssuances(Filter As EBTCardIssuanceFilter) As CardIssuanceHistory(Of FarmersMarketCardIssuance, FarmersMarketCardDeactivation) Implements IFoodDataService.GetFarmersMarketCardIssuances
        Dim issued = Table(Of FarmersMarketCardIssuance).Where(Function(i) i.FamilyID = Filter.FamilyID AndAlso Nullable.Equals(i.FosterIndividualID, Filter.FosterIndividualID))
        Dim issuedIDs = issued.Select(Function(i) i.ID).ToList()
        Dim deactivations = Table(Of FarmersMarketCardDeactivation).Where(Function(d) issuedIDs.Contains(d.FarmersMarketCardIssuanceID))
        Dim deactivatedIDs = deactivations.Select(Function(d) d.FarmersMarketCardIssuanceID).ToList()
        Dim history As New CardIssuanceHistory(Of FarmersMarketCardIssuance, FarmersMarketCardDeactivation)
        If Filter.IncludeCardIssuances Then history.CardIssuances = issued.Where(Function(i) Not deactivatedIDs.Contains(i.ID)).Select(Function(i) Tuple.Create(i.CardNumber, i)).ToList()
        If Filter.IncludeCardDeactivations Then history.CardDeactivations = deactivations
        Return history
    End Function

    Public Function GetFarmersMarketEBANumber(ID As Integer?, FamilyID As Integer?, IndividualID As Integer?, FMNPAccountNumber As String) As List(Of FarmersMarketEBANumber) Implements IFoodDataService.GetFarmersMarketEBANumber
        Return Table(Of FarmersMarketEBANumber).Where(Function(n) (Not ID.HasValue OrElse n.ID = ID.Value) AndAlso
                                                                  (Not FamilyID.HasValue OrElse n.FamilyID = FamilyID.Value) AndAlso
                                                                  (Not IndividualID.HasValue OrElse n.IndividualID = IndividualID.Value) AndAlso
                                                                  (String.IsNullOrEmpty(FMNPAccountNumber) OrElse String.Equals(n.FMNPAccountNumber, FMNPAccountNumber, StringComparison.OrdinalIgnoreCase)))
    End Function

    Public Function SaveFarmersMarketEBANumber(EBANumber As FarmersMarketEBANumber) As Boolean Implements IFoodDataService.SaveFarmersMarketEBANumber
        Table(Of FarmersMarketEBANumber).Save(EBANumber)
        Return True
    End Function

    Public Function IssueFMEBTFoodBenefitsForFosterChild(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As FarmersMarketFoodInstrument, FoodInstrumentType As FoodInstrumentTypeEnum) As FoodIssuanceReturnObject Implements IFoodDataService.IssueFMEBTFoodBenefitsForFosterChild
        Return IssueFMBenefits(ClinicID, AccountNumber, FoodInstrument)
    End Function

    Public Function IssueFMEBTFoodBenefitsByFamilyIdentifier(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As FarmersMarketFoodInstrument, FoodInstrumentType As FoodInstrumentTypeEnum) As FoodIssuanceReturnObject Implements IFoodDataService.IssueFMEBTFoodBenefitsByFamilyIdentifier
        Return IssueFMBenefits(ClinicID, AccountNumber, FoodInstrument)
    End Function

    Public Function ReplaceCurrentEBTFormulaBenefits(ServerID As Integer, FamilyID As Integer, ClinicID As Integer, IssuanceDay As Date, LastIssuanceDay As Date, NewFormula As List(Of FoodIssuanceAggregation), CurrentFormula As List(Of FoodIssuanceAggregation), Participations As List(Of Participation)) As FoodIssuanceReturnObject Implements IFoodDataService.ReplaceCurrentEBTFormulaBenefits
        FormulaBenefits(FamilyID) = NewFormula
        Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True}
    End Function

    ''' <summary>The EBT host's rejection of the benefit adjustment, with that error code.</summary>
    Private Shared Function Rejected(ErrorCode As String) As List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest))
        Return New List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest)) From {
            New EBTRequestResponsePair(Of EBTAdjustBenefitsRequest) With {.Request = New EBTAdjustBenefitsRequest, .Response = Answer(ErrorCode)}}
    End Function

    ''' <summary>The EBT host's answer: a success, or the failure of that error code.</summary>
    Private Shared Function Answer(ErrorCode As String) As EBTResponseMessage
        Return New EBTResponseMessage With {.IsSuccess = ErrorCode Is Nothing, .ErrorCode = ErrorCode}
    End Function

    ''' <summary>Keeps the farmers' market food instrument as issued at the clinic when the account exists.</summary>
    Private Shared Function IssueFMBenefits(ClinicID As Integer, AccountNumber As String, FoodInstrument As FarmersMarketFoodInstrument) As FoodIssuanceReturnObject
        If Not EBTAccounts.ContainsKey(If(AccountNumber, "")) Then
            Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IsUnrecoverableFailure = True, .EBTResponses = Rejected("NoAccount")}
        End If
        FoodInstrument.ClinicID = ClinicID
        Table(Of FarmersMarketFoodInstrument).Save(FoodInstrument)
        Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True}
    End Function

    ' Food-benefit and M-O operations
    Public Function SearchProducts(ProductID As Integer?, Name As String, ProductTypeIDs As List(Of Integer)) As List(Of Product) Implements IFoodDataService.SearchProducts
        Return Table(Of Product).Where(Function(p) (Not ProductID.HasValue OrElse p.ID = ProductID.Value) AndAlso
                                            (String.IsNullOrEmpty(Name) OrElse String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase)) AndAlso
                                            (ProductTypeIDs Is Nothing OrElse ProductTypeIDs.Contains(p.ProductTypeID)))
    End Function

    Public Function GetProducts(ProductTypeID As Integer) As List(Of Product) Implements IFoodDataService.GetProducts
        Return Table(Of Product).Where(Function(p) p.ProductTypeID = ProductTypeID)
    End Function

    Public Function GetProduct(ProductID As Integer) As Product Implements IFoodDataService.GetProduct
        Return Table(Of Product).Find(ProductID)
    End Function

    Public Function GetAllFoodCategories() As List(Of FoodCategory) Implements IFoodDataService.GetAllFoodCategories
        Return Table(Of FoodCategory).All()
    End Function

    Public Function GetAllAllowablePerClassification(FoodClassificationID As Integer) As List(Of FoodCategory) Implements IFoodDataService.GetAllAllowablePerClassification
        ' The categories the food classification allows some of.
        Dim categoryIDs = Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso f.MaximumQuantity > 0).Select(Function(f) f.FoodCategoryID).ToList()
        Return Table(Of FoodCategory).Where(Function(c) categoryIDs.Contains(c.ID))
    End Function

    Public Function GetFoodSubcategory(FoodSubcategoryID As Integer) As FoodSubcategory Implements IFoodDataService.GetFoodSubcategory
        Return Table(Of FoodSubcategory).Find(FoodSubcategoryID)
    End Function

    Public Function GetAllFoodSubcategoriesAllowed(ID As Integer) As IList(Of FoodSubcategory) Implements IFoodDataService.GetAllFoodSubcategoriesAllowed
        ' The category's (ID) subcategories active today.
        Return Table(Of FoodSubcategory).Where(Function(s) s.FoodCategoryID = ID AndAlso IsActiveOn(s, Date.Today))
    End Function

    Public Function GetFoodSubcategoriesActiveNow(ID As Integer) As List(Of FoodSubcategory) Implements IFoodDataService.GetFoodSubcategoriesActiveNow
        ' The subcategories active today, of the category (ID) or, for 0, of every category.
        Return Table(Of FoodSubcategory).Where(Function(s) (ID = 0 OrElse s.FoodCategoryID = ID) AndAlso IsActiveOn(s, Date.Today))
    End Function

    Public Function GetFoodSubcategoryMaintenanceONLY(ID As Integer) As FoodSubcategory Implements IFoodDataService.GetFoodSubcategoryMaintenanceONLY
        Return Table(Of FoodSubcategory).Find(ID)
    End Function

    Public Function GetFoodSubcategories(ID As Integer) As List(Of FoodSubcategory) Implements IFoodDataService.GetFoodSubcategories
        ' Every subcategory of the category (ID) or, for 0, of every category, active or not, with its category.
        Dim subcategories = Table(Of FoodSubcategory).Where(Function(s) ID = 0 OrElse s.FoodCategoryID = ID)
        subcategories.ForEach(Sub(s) s.FoodCategory = Table(Of FoodCategory).Find(s.FoodCategoryID))
        Return subcategories
    End Function

    Public Function GetOverrideHistory(ID As Integer) As List(Of FoodInstrumentOverrideWithVendor) Implements IFoodDataService.GetOverrideHistory
        ' The forced payments of the instrument (ID), found by its serial number.
        Dim instrument As FoodInstrument = Table(Of FoodInstrument).Find(ID)
        If instrument Is Nothing Then Return New List(Of FoodInstrumentOverrideWithVendor)
        Return Table(Of FoodInstrumentOverrideWithVendor).Where(Function(o) o.FISerialNumber = instrument.SerialNumber)
    End Function

    Public Function UpdatePrintDates(FoodInstrumentsList As List(Of FoodInstrument)) As Boolean Implements IFoodDataService.UpdatePrintDates
        ' Marks the stored instruments printed: their print date (today when none is given) and print name.
        For Each printed In FoodInstrumentsList
            Dim stored As FoodInstrument = Table(Of FoodInstrument).Find(printed.ID)
            If stored Is Nothing Then Return False
            stored.PrintDate = If(printed.PrintDate, Date.Today)
            stored.PrintName = If(printed.PrintName, stored.PrintName)
        Next
        Return True
    End Function

    Public Function GetFoodInstrumentBySerialNumber(SerialNumber As Long) As FoodInstrument Implements IFoodDataService.GetFoodInstrumentBySerialNumber
        Return Table(Of FoodInstrument).Where(Function(f) f.SerialNumber = SerialNumber).FirstOrDefault()
    End Function

    Public Function GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart As Date, DateCounterEnd As Date, ClinicIDList As List(Of Integer)) As List(Of FoodInstrument) Implements IFoodDataService.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList
        ' The instruments the clinics issued between the two days.
        Return Table(Of FoodInstrument).Where(Function(f) f.IssuedDate.HasValue AndAlso f.IssuedDate.Value.Date >= DateCounterStart.Date AndAlso f.IssuedDate.Value.Date <= DateCounterEnd.Date AndAlso
            f.ClinicID.HasValue AndAlso ClinicIDList.Contains(f.ClinicID.Value))
    End Function

    Public Function GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID As Integer) As Integer Implements IFoodDataService.GetIssuedOrPreviouslyIssuedFoodInstrumentCount
        ' How many instruments issued to the family (ID) can still be used after today (last day to use later than today).
        Return Table(Of FoodInstrument).Where(Function(f) f.FamilyID.GetValueOrDefault() = ID AndAlso f.IssuedDate.HasValue AndAlso f.LastUseDate.HasValue AndAlso f.LastUseDate.Value.Date > Date.Today).Count
    End Function

    Public Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As String, ToList As List(Of FoodInstrument), CashValue As Integer) As FoodIssuanceReturnObject Implements IFoodDataService.IssueEBTFoodBenefitsByMockParticipantIdentifier
        ' Issues the instruments at the clinic (ID) to the fictional participant's EBT account, as instruments of the type CashValue
        ' (FoodInstrumentTypeEnum); fails when the EBT host has no such account.
        If Not EBTAccounts.ContainsKey(If(FamilyIdentifier, "")) Then
            Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IsUnrecoverableFailure = True, .EBTResponses = New List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest)) From {New EBTRequestResponsePair(Of EBTAdjustBenefitsRequest) With {.Response = Answer("NoAccount")}}}
        End If
        For Each instrument In ToList
            instrument.ClinicID = ID
            instrument.FoodInstrumentTypeID = CashValue
            instrument.IssuedDate = Date.Today
            SaveWithDetails(instrument)
        Next
        Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True}
    End Function

    Public Function CreateFINumberString(FoodInstruments As List(Of FoodInstrument)) As String Implements IFoodDataService.CreateFINumberString
        ' The instruments' serial numbers, in order, apart by commas.
        Return String.Join(", ", FoodInstruments.Select(Function(f) f.SerialNumber).OrderBy(Function(n) n))
    End Function

    Public Function IssueFoodInstruments(ServerID As Integer, NewFoodInstruments As List(Of FoodInstrument), StartingSerialNumber As Decimal, Offline As Boolean) As List(Of FoodInstrument) Implements IFoodDataService.IssueFoodInstruments
        Dim issued As New List(Of FoodInstrument)
        SyncLock GetType(FoodInstrument)
            Dim serial As Decimal = If(StartingSerialNumber > 0, StartingSerialNumber, Table(Of FoodInstrument).All().Select(Function(fi) fi.SerialNumber).DefaultIfEmpty(0).Max() + 1)
            For Each fi In If(NewFoodInstruments, New List(Of FoodInstrument))
                fi.ID = 0
                ' An instrument that comes numbered keeps its number; the others are numbered in turn.
                If fi.SerialNumber = 0 Then
                    fi.SerialNumber = serial
                    serial += 1
                End If
                If Not fi.IssuedDate.HasValue Then fi.IssuedDate = Date.Today
                ' An instrument counts in the participation month of its first day to use (its issue day when it has none).
                Dim firstDay As Date = If(fi.FirstUseDate, fi.IssuedDate.Value).Date
                If fi.ParticipationMonthID = 0 Then fi.ParticipationMonthID = If(Table(Of ParticipationMonth).Where(Function(m) m.StartDate.Date <= firstDay AndAlso firstDay <= m.EndDate.Date).FirstOrDefault()?.ID, 0)
                fi.IsOnline = Not Offline
                SaveWithDetails(fi)
                issued.Add(fi)
            Next
        End SyncLock
        Return issued
    End Function

    Public Function CalculateTotalRedemptionAmount(GetStateAgencyID As Integer, ID As Integer) As Decimal Implements IFoodDataService.CalculateTotalRedemptionAmount
        ' What the state agency paid for the EBT redemptions of the participation month (ID).
        Return Table(Of EBTRedemptionTransaction).Where(Function(t) t.StateAgencyID = GetStateAgencyID AndAlso t.ParticipationMonthID = ID).Sum(Function(t) t.PaidAmount)
    End Function

    Public Function GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID As Integer) As EBTRedemptionTransaction Implements IFoodDataService.GetEBTRedemptionTransactionByID
        Return Table(Of EBTRedemptionTransaction).Find(EBTRedemptionTransactionID)
    End Function

    Public Function GetAllEBTTransactionDetailsForClinicView(StartDate As Date, EndDate As Date, ID As Integer) As List(Of JournalTransactionHistory) Implements IFoodDataService.GetAllEBTTransactionDetailsForClinicView
        ' The EBT redemptions between the two days of the families of the clinic (ID), newest first.
        Return Table(Of EBTRedemptionTransaction).Where(Function(t) t.EBTTransactionDateTime.Date >= StartDate.Date AndAlso t.EBTTransactionDateTime.Date <= EndDate.Date AndAlso
            t.FamilyID.HasValue AndAlso Table(Of Family).Find(t.FamilyID.Value)?.ClinicID = ID).
            OrderByDescending(Function(t) t.EBTTransactionDateTime).Select(AddressOf JournalRow).ToList()
    End Function

    Public Function GetAllEBTTransactionDetailsForVendorView(Filter As EBTTransactionByVendorSearchCriteria) As List(Of JournalTransactionHistory) Implements IFoodDataService.GetAllEBTTransactionDetailsForVendorView
        ' The page (rows from StartRow, counted from 1, TakeRecordCount of them) of the vendor's redemptions between the two days,
        ' ordered by the sort fields (JournalTransactionHistory properties).
        Dim rows As IEnumerable(Of JournalTransactionHistory) = VendorRedemptions(Filter).Select(AddressOf JournalRow)
        Dim sorted As IOrderedEnumerable(Of JournalTransactionHistory) = Nothing
        For Each field In If(Filter.SortFields, New List(Of SortDescription))
            Dim prop = GetType(JournalTransactionHistory).GetProperty(field.FieldName)
            If prop Is Nothing Then Continue For
            Dim key As Func(Of JournalTransactionHistory, Object) = Function(r) prop.GetValue(r)
            Dim descending As Boolean = field.Direction = System.ComponentModel.ListSortDirection.Descending
            sorted = If(sorted Is Nothing, If(descending, rows.OrderByDescending(key), rows.OrderBy(key)), If(descending, sorted.ThenByDescending(key), sorted.ThenBy(key)))
        Next
        rows = If(sorted, rows).Skip(Math.Max(CInt(Val(Filter.StartRow)) - 1, 0))
        Return If(Filter.TakeRecordCount > 0, rows.Take(Filter.TakeRecordCount), rows).ToList()
    End Function

    Public Function GetAllEBTTransactionCountForVendorView(Filter As EBTTransactionByVendorSearchCriteria) As Integer Implements IFoodDataService.GetAllEBTTransactionCountForVendorView
        Return VendorRedemptions(Filter).Count
    End Function

    Public Function GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID As Integer) As EBTRedemptionTransactionDetail Implements IFoodDataService.GetEBTRedemptionTransactionDetail
        Return Table(Of EBTRedemptionTransactionDetail).Find(EBTRedemptionTransactionDetailID)
    End Function

    Public Function GetMaximumFoodQuantityBySubCategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Integer Implements IFoodDataService.GetMaximumFoodQuantityBySubCategory
        ' The most of the subcategory the food classification allows; 0 when it allows none.
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso f.FoodSubcategoryID = FoodSubcategoryID).Select(Function(f) f.MaximumQuantity).FirstOrDefault()
    End Function

    Public Function UpdateFoodListByFoodCategory(FoodClassificationID As Integer, ID As Integer, MaximumQuantity As Integer, Quantity As Integer) As Boolean Implements IFoodDataService.UpdateFoodListByFoodCategory
        ' Sets the maximum and medical-documentation quantity (Quantity, as Edit Category Maximums passes it) of the
        ' classification's foods of the category (ID); False when it has none.
        Dim foods = Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso f.FoodCategoryID = ID)
        For Each food In foods
            food.MaximumQuantity = MaximumQuantity
            food.MedicalDocumentationQuantity = Quantity
        Next
        Return foods.Count > 0
    End Function

    Public Function GetFoodsByFoodClassificationIDMaintenanceONLY(ID As Integer) As List(Of Food) Implements IFoodDataService.GetFoodsByFoodClassificationIDMaintenanceONLY
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = ID)
    End Function

    Public Function GetFoodsForAllSubcategories() As List(Of Food) Implements IFoodDataService.GetFoodsForAllSubcategories
        Return Table(Of Food).All()
    End Function

    Public Function GetFoodsByFoodClassificationID(FoodClassificationID As Integer) As List(Of Food) Implements IFoodDataService.GetFoodsByFoodClassificationID
        ' The classification's foods whose subcategory is active today.
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso IsActiveOn(Table(Of FoodSubcategory).Find(f.FoodSubcategoryID), Date.Today))
    End Function

    Public Function GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID As Integer, FoodCategoryID As Integer, MedicallyPrescribedSubcatIDs As List(Of Integer)) As List(Of FoodSubcategory) Implements IFoodDataService.GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory
        ' The category's subcategories that may be prescribed with medical documentation in the classification, and those
        ' already prescribed medically (MedicallyPrescribedSubcatIDs).
        Dim prescribable = Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso f.FoodCategoryID = FoodCategoryID AndAlso f.MedicalDocumentationQuantity.GetValueOrDefault() > 0).Select(Function(f) f.FoodSubcategoryID).ToList()
        Dim prescribed = If(MedicallyPrescribedSubcatIDs, New List(Of Integer))
        Return Table(Of FoodSubcategory).Where(Function(s) s.FoodCategoryID = FoodCategoryID AndAlso (prescribable.Contains(s.ID) OrElse prescribed.Contains(s.ID)))
    End Function

    Public Function GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Food Implements IFoodDataService.GetFoodByFoodClassificationAndFoodSubcategory
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso f.FoodSubcategoryID = FoodSubcategoryID).FirstOrDefault()
    End Function

    Public Function GetFoodsBySubcategoryMaintenanceONLY(ID As Integer) As List(Of Food) Implements IFoodDataService.GetFoodsBySubcategoryMaintenanceONLY
        Return Table(Of Food).Where(Function(f) f.FoodSubcategoryID = ID)
    End Function

    Public Function GetDefaultFoodPrescription(FoodClassificationID As Integer) As List(Of Food) Implements IFoodDataService.GetDefaultFoodPrescription
        ' The classification's foods given by default: those with an initial quantity.
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso f.InitialQuantity > 0)
    End Function

    Public Function GetAllAllowableFood(FoodClassificationID As Integer) As List(Of Food) Implements IFoodDataService.GetAllAllowableFood
        ' The classification's foods it allows some of.
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID AndAlso f.MaximumQuantity > 0)
    End Function

    Public Function GetIssuedFormulaFromInventoryOrWarehouse(ClinicID As Integer, LocalAgencyID As Integer, StateAgencyID As Integer, FamilyWICID As String, StartDate As Date, EndDate As Date, IsIncludeFormulaWareHouse As Boolean) As List(Of FormulaIssued) Implements IFoodDataService.GetIssuedFormulaFromInventoryOrWarehouse
        ' The formula issued between the two days at the clinic (or, for clinic 0, in the local agency; for both 0, in the state agency),
        ' to the family when a WIC ID is given; warehouse issues only when asked for.
        Return Table(Of FormulaIssued).Where(Function(f) f.IssuedDate.Date >= StartDate.Date AndAlso f.IssuedDate.Date <= EndDate.Date AndAlso
            (IsIncludeFormulaWareHouse OrElse Not f.IsFromFormulaWarehouse) AndAlso (String.IsNullOrEmpty(FamilyWICID) OrElse f.FamilyWICID = FamilyWICID) AndAlso
            If(ClinicID <> 0, f.ClinicID = ClinicID, If(LocalAgencyID <> 0, LocalAgencyIDOfClinic(f.ClinicID) = LocalAgencyID, StateAgencyIDOfClinic(f.ClinicID) = StateAgencyID)))
    End Function

    Public Function GetAllManualTemplateTypes() As List(Of ManualTemplate) Implements IFoodDataService.GetAllManualTemplateTypes
        Return Table(Of ManualTemplate).All()
    End Function

    Public Function GetEligibleFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance) Implements IFoodDataService.GetEligibleFoodInstrumentIssuanceMembers
        ' The family's members certified today, each with the certification and the family's issuance frequency.
        Return CertifiedMembers(Family).Select(Function(m) New FoodInstrumentIssuance With {.Individual = m.Item1, .Certification = m.Item2, .IsEnable = True,
            .IssuanceFrequency = LinkIssuanceFrequency(Family).IssuanceFrequency}).ToList()
    End Function

    Public Function GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance) Implements IFoodDataService.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers
        ' The family's members certified today who got no farmers' market instrument this year and whose WIC category has a
        ' farmers' market benefit (FarmersMarketCategoryEligibility), each with that benefit.
        Dim served = Table(Of FarmersMarketFoodInstrument).Where(Function(f) f.IssuedDate.HasValue AndAlso f.IssuedDate.Value.Year = Date.Today.Year).Select(Function(f) f.IndividualID).ToList()
        Dim benefit = Function(m As Individual) Table(Of FarmersMarketCategoryEligibility).Where(Function(c) c.WICCategory IsNot Nothing AndAlso
            (TypeOf m Is Woman OrElse TypeOf m Is Child) AndAlso c.WICCategory.ID = CInt(m.GetWICCategory())).FirstOrDefault()?.MaximumBenefit
        Return CertifiedMembers(Family).Where(Function(m) Not served.Contains(m.Item1.ID) AndAlso benefit(m.Item1) IsNot Nothing).
            Select(Function(m) New FoodInstrumentIssuance With {.Individual = m.Item1, .Certification = m.Item2, .IsEnable = True, .MaximumBenefit = benefit(m.Item1)}).ToList()
    End Function

    Public Function GetFamilyIssuanceDays(FamilyID As Integer) As List(Of FamilyIssuanceDay) Implements IFoodDataService.GetFamilyIssuanceDays
        ' The day the issuance-day popup saved on the family (Family.IssuanceDay) first, then any other days kept for it.
        Dim days = Table(Of FamilyIssuanceDay).Where(Function(d) d.FamilyID = FamilyID)
        Dim saved As Integer? = Table(Of Family).Find(FamilyID)?.IssuanceDay
        If saved.HasValue Then days.Insert(0, New FamilyIssuanceDay(saved.Value) With {.FamilyID = FamilyID})
        Return days
    End Function

    Public Function GetAllDelayedSignatureFoodInstruments() As List(Of FoodInstrument) Implements IFoodDataService.GetAllDelayedSignatureFoodInstruments
        ' Issued instruments still waiting for the signature.
        Return Table(Of FoodInstrument).Where(Function(f) f.IssuedDate.HasValue AndAlso Not f.SignatureID.HasValue)
    End Function

    Public Function GetAllDelayedSignatureFarmersMarketFoodInstruments() As List(Of FarmersMarketFoodInstrument) Implements IFoodDataService.GetAllDelayedSignatureFarmersMarketFoodInstruments
        Return Table(Of FarmersMarketFoodInstrument).Where(Function(f) f.IssuedDate.HasValue AndAlso Not f.SignatureID.HasValue)
    End Function

    Public Function GetManualTemplateTypes() As List(Of ManualTemplate) Implements IFoodDataService.GetManualTemplateTypes
        Return Table(Of ManualTemplate).All()
    End Function

    Public Function GetStandardPackageTypes() As List(Of ManualTemplate) Implements IFoodDataService.GetStandardPackageTypes
        Return Table(Of ManualTemplate).Where(Function(t) t.IsStandardPackage)
    End Function

    Public Function GetFirstMonthBenefitProration(IssuanceDay As Integer) As ProrationRule Implements IFoodDataService.GetFirstMonthBenefitProration
        ' The rule for the day of the month (IssuanceDay) the family's benefits start on; a day out of 1 to 31 counts as today.
        Dim day As Integer = If(IssuanceDay < 1 OrElse IssuanceDay > 31, Date.Today.Day, IssuanceDay)
        Return Table(Of ProrationRule).Where(Function(r) r.StartDay <= day AndAlso day <= r.EndDay).FirstOrDefault()
    End Function

    Public Function GetFoodInstrumentDetails(FoodInstrumentID As Integer) As List(Of FoodInstrumentDetail) Implements IFoodDataService.GetFoodInstrumentDetails
        Return Table(Of FoodInstrumentDetail).Where(Function(d) d.FoodInstrumentID = FoodInstrumentID)
    End Function

    Public Function GetTotalFoodInstrumentsExpired(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements IFoodDataService.GetTotalFoodInstrumentsExpired
        ' Past its expiration date, or its last day to use where no expiration date is set (Date.MinValue).
        Return MonthInstruments(ParticipationMonthID, StateAgencyID).Where(Function(f) f.PaidAmount.GetValueOrDefault() = 0 AndAlso (f.IsExpired OrElse If(f.ExpirationDate = Date.MinValue, f.LastUseDate, f.ExpirationDate).GetValueOrDefault(Date.MaxValue).Date < Date.Today) AndAlso Not IsVoided(f)).Count
    End Function

    Public Function GetTotalFoodInstrumentsRedeemed(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements IFoodDataService.GetTotalFoodInstrumentsRedeemed
        Return MonthInstruments(ParticipationMonthID, StateAgencyID).Where(Function(f) f.PaidAmount.GetValueOrDefault() <> 0).Count
    End Function

    Public Function GetTotalFoodInstrumentsVoided(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements IFoodDataService.GetTotalFoodInstrumentsVoided
        Return MonthInstruments(ParticipationMonthID, StateAgencyID).Where(AddressOf IsVoided).Count
    End Function

    Public Function CalculateTotalFIRedemptionPaidAmount(ParticipationMonthID As Integer, StateAgencyID As Integer) As Decimal Implements IFoodDataService.CalculateTotalFIRedemptionPaidAmount
        Return MonthInstruments(ParticipationMonthID, StateAgencyID).Sum(Function(f) f.PaidAmount)
    End Function

    Public Function DetermineIfClinicIsInAFarmersMarketSeason(ClinicID As Integer) As FarmersMarketSeason Implements IFoodDataService.DetermineIfClinicIsInAFarmersMarketSeason
        ' The season of the clinic's state agency that today falls in; Nothing out of season.
        Dim stateAgencyID As Integer = StateAgencyIDOfClinic(ClinicID)
        Return Table(Of FarmersMarketSeason).Where(Function(s) s.StateAgencyID = stateAgencyID AndAlso s.SeasonStartDate.Date <= Date.Today AndAlso Date.Today <= s.SeasonEndDate.Date).FirstOrDefault()
    End Function

    Public Function GetFarmersMarketStateEligibilityforCurrentYear() As FarmersMarketStateEligibility Implements IFoodDataService.GetFarmersMarketStateEligibilityforCurrentYear
        Return Table(Of FarmersMarketStateEligibility).Where(Function(e) e.Year = Date.Today.Year).FirstOrDefault()
    End Function

    Public Function GetFarmersMarketFundsUsed(Clinic As Integer, LocalAgencyID As Integer, StateAgencyID As Integer) As Decimal Implements IFoodDataService.GetFarmersMarketFundsUsed
        ' What this year's farmers' market instruments of the clinic (or, for clinic 0, of the local agency; for both 0, of the state agency) obligate.
        Return Table(Of FarmersMarketFoodInstrument).Where(Function(f) f.IssuedDate.HasValue AndAlso f.IssuedDate.Value.Year = Date.Today.Year AndAlso
            If(Clinic <> 0, f.ClinicID = Clinic, If(LocalAgencyID <> 0, LocalAgencyIDOfClinic(f.ClinicID) = LocalAgencyID, StateAgencyIDOfClinic(f.ClinicID) = StateAgencyID))).
            Sum(Function(f) f.ObligationAmount.GetValueOrDefault())
    End Function

    Public Function GetCurrentFoodInstrumentParticipations(FamilyID As Integer) As List(Of Participation) Implements IFoodDataService.GetCurrentFoodInstrumentParticipations
        ' The live participations of the family's members in the participation month of today and the months after it
        ' (benefits are issued ahead), each with its individual.
        Dim memberIDs = Table(Of Individual).Where(Function(i) i.FamilyID = FamilyID).Select(Function(i) i.ID).ToList()
        Dim monthIDs = Table(Of ParticipationMonth).Where(Function(m) Date.Today <= m.EndDate.Date).Select(Function(m) m.ID).ToList()
        Dim current = Table(Of Participation).Where(Function(p) memberIDs.Contains(p.IndividualID) AndAlso monthIDs.Contains(p.ParticipationMonthID) AndAlso Not p.IsDeleted AndAlso Not p.IsDisregarded)
        current.ForEach(Sub(p) p.Individual = Table(Of Individual).Find(p.IndividualID))
        Return current
    End Function

    Public Function GetCurrentFarmersMarketFoodInstrumentParticipations(FamilyID As Integer) As List(Of FarmersMarketParticipation) Implements IFoodDataService.GetCurrentFarmersMarketFoodInstrumentParticipations
        ' The family's members' live farmers' market participations in a redemption period that today falls in.
        Dim memberIDs = Table(Of Individual).Where(Function(i) i.FamilyID = FamilyID).Select(Function(i) i.ID).ToList()
        Dim periodIDs = Table(Of FarmersMarketRedemptionPeriod).Where(Function(r) r.RedemptionPeriodStartDate.Date <= Date.Today AndAlso Date.Today <= r.RedemptionPeriodEndDate.Date).Select(Function(r) r.ID).ToList()
        Return Table(Of FarmersMarketParticipation).Where(Function(p) memberIDs.Contains(p.IndividualID) AndAlso periodIDs.Contains(p.FarmersMarketRedemptionPeriodID) AndAlso Not p.IsDeleted)
    End Function

    Public Function GetFoodInstrumentVoid(FoodInstrumentID As Integer) As FoodInstrumentVoid Implements IFoodDataService.GetFoodInstrumentVoid
        ' The instrument's void, with the reason it was voided for.
        Dim void As FoodInstrumentVoid = Table(Of FoodInstrumentVoid).Where(Function(v) v.FoodInstrumentID = FoodInstrumentID).LastOrDefault()
        If void IsNot Nothing Then void.FIVoidReason = LookupTable(Of Lookup.FIVoidReason).Find(void.lkFIVoidReasonID)
        Return void
    End Function

    Public Function GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber As Long, EndingSerialNumber As Long, FICreationStatusID As Integer, IsOnline As Boolean?) As List(Of FoodInstrument) Implements IFoodDataService.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus
        ' The instruments numbered from the first to the last serial number in that creation status; IsOnline, when given,
        ' keeps those made on the online (True) or an offline (False) server.
        Return Table(Of FoodInstrument).Where(Function(f) f.SerialNumber >= StartingSerialNumber AndAlso f.SerialNumber <= EndingSerialNumber AndAlso f.ctFICreationStatusID = FICreationStatusID AndAlso
            (Not IsOnline.HasValue OrElse f.IsOnline = IsOnline.Value)).OrderBy(Function(f) f.SerialNumber).ToList()
    End Function

    Public Function SaveOrUpdateFoodInstrumentsList(FoodInstruments As List(Of FoodInstrument)) As Boolean Implements IFoodDataService.SaveOrUpdateFoodInstrumentsList
        FoodInstruments.ForEach(Sub(fi) SaveWithDetails(fi))
        Return True
    End Function

    Public Function UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber As Long, EndingSerialNumber As Long) As Boolean Implements IFoodDataService.UpdateFoodInstrumentFICreationStatustoPending
        ' Puts the printed instruments of the range in the Pending creation status; False when the range holds none.
        Dim printed = Table(Of FoodInstrument).Where(Function(f) f.SerialNumber >= StartingSerialNumber AndAlso f.SerialNumber <= EndingSerialNumber)
        For Each instrument In printed
            instrument.ctFICreationStatusID = FoodInstrumentCreationStatus.Pending
        Next
        Return printed.Count > 0
    End Function

    Public Function GetFoodInstrumentsByFamily(FamilyID As Integer, IncludeVoided As Boolean) As List(Of FoodInstrument) Implements IFoodDataService.GetFoodInstrumentsByFamily
        Dim voided = Table(Of FoodInstrumentVoid).All().Select(Function(v) v.FoodInstrumentID).ToList()
        Return Table(Of FoodInstrument).Where(Function(f) f.FamilyID.GetValueOrDefault() = FamilyID AndAlso (IncludeVoided OrElse Not voided.Contains(f.ID))).
            OrderBy(Function(f) f.SerialNumber).ToList()
    End Function

    Public Function VoidSelectedFoodInstruments(ClinicID As Integer, FoodInstrumentIDs As List(Of Integer), VoidReason As Integer, VoidDate As Date) As Boolean Implements IFoodDataService.VoidSelectedFoodInstruments
        ' Voids each instrument on that day for that reason (lookup FIVoidReason ID), putting it in the seeded Voided status
        ' (4, the one the first commit's void of printing instruments sets); False when one is unknown.
        For Each id In FoodInstrumentIDs
            Dim instrument As FoodInstrument = Table(Of FoodInstrument).Find(id)
            If instrument Is Nothing Then Return False
            instrument.ctFICreationStatusID = FoodInstrumentCreationStatus.Voided
            Table(Of FoodInstrumentVoid).Save(New FoodInstrumentVoid With {.FoodInstrumentID = id, .VoidDate = VoidDate, .lkFIVoidReasonID = VoidReason})
        Next
        Return True
    End Function

    Public Function VoidSelectedFarmersMarketFoodInstruments(FoodInstrumentIDs As List(Of Integer), Criteria As Integer, VoidDate As Date, PrintNew As Boolean) As Boolean Implements IFoodDataService.VoidSelectedFarmersMarketFoodInstruments
        ' Voids each farmers' market instrument on that day; PrintNew only tells whether new ones are printed in their place.
        For Each id In FoodInstrumentIDs
            Dim instrument As FarmersMarketFoodInstrument = Table(Of FarmersMarketFoodInstrument).Find(id)
            If instrument Is Nothing Then Return False
            instrument.VoidDate = VoidDate
            instrument.VoidCriteria = Criteria
        Next
        Return True
    End Function

    Public Function DeterminePreviousEBTIssuanceFailures(FoodInstrumentIDs As List(Of Integer)) As List(Of Integer) Implements IFoodDataService.DeterminePreviousEBTIssuanceFailures
        Return FoodInstrumentIDs.Where(Function(id) If(Table(Of FoodInstrument).Find(id)?.EBTIssuanceFailed, False)).ToList()
    End Function

    Public Function SaveFoodInstrument(ServerID As Integer, FoodInstrument As FoodInstrument) As Integer Implements IFoodDataService.SaveFoodInstrument
        Return SaveWithDetails(FoodInstrument)
    End Function

    ''' <summary>
    ''' Keeps the instrument with its detail lines, as every call that stores an instrument keeps them: each line is a detail
    ''' row of the instrument (a new one, or one of another instrument, numbered anew) linked to its food subcategory, as a
    ''' read joins it (the check printing reads it), and the instrument's list holds those same rows, so a read of the
    ''' instrument and of its details answers the same lines; rows of lines it no longer has go. Returns the instrument's ID.
    ''' </summary>
    Friend Shared Function SaveWithDetails(Instrument As FoodInstrument) As Integer
        Table(Of FoodInstrument).Save(Instrument)
        Instrument.FoodInstrumentDetails = If(Instrument.FoodInstrumentDetails, New List(Of FoodInstrumentDetail))
        For Each detail In Instrument.FoodInstrumentDetails
            If Table(Of FoodInstrumentDetail).Find(detail.ID)?.FoodInstrumentID <> Instrument.ID Then detail.ID = 0
            detail.FoodInstrumentID = Instrument.ID
            If detail.FoodSubcategory Is Nothing Then detail.FoodSubcategory = Table(Of FoodSubcategory).Find(detail.FoodSubcategoryID)
            Table(Of FoodInstrumentDetail).Save(detail)
        Next
        Dim kept = Instrument.FoodInstrumentDetails.Select(Function(d) d.ID).ToList()
        For Each gone In Table(Of FoodInstrumentDetail).Where(Function(d) d.FoodInstrumentID = Instrument.ID AndAlso Not kept.Contains(d.ID))
            Table(Of FoodInstrumentDetail).Remove(gone.ID)
        Next
        Return Instrument.ID
    End Function

    Public Function SaveFoodSubcategory(FoodSubcategory As FoodSubcategory) As Integer Implements IFoodDataService.SaveFoodSubcategory
        Return Table(Of FoodSubcategory).Save(FoodSubcategory)
    End Function

    Public Function SearchFoodSubcategoriesByName(CategoryDescription As String, SubCategoryDescription As String) As List(Of FoodSubcategory) Implements IFoodDataService.SearchFoodSubcategoriesByName
        Dim has = Function(text As String, part As String) String.IsNullOrEmpty(part) OrElse (text IsNot Nothing AndAlso text.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0)
        Return Table(Of FoodSubcategory).Where(Function(s) has(s.Description, SubCategoryDescription) AndAlso
                                                   has(If(Table(Of FoodCategory).Find(s.FoodCategoryID)?.Description, ""), CategoryDescription))
    End Function

    Public Function GetActiveFoodSubcategories(FoodCategoryID As Integer, AsOfDate As Date) As List(Of FoodSubcategory) Implements IFoodDataService.GetActiveFoodSubcategories
        Return Table(Of FoodSubcategory).Where(Function(s) s.FoodCategoryID = FoodCategoryID AndAlso IsActiveOn(s, AsOfDate))
    End Function

    Public Function IssueEBTFoodBenefits(LocationID As Integer, FamilyWicID As String, FoodInstruments As List(Of FoodInstrument), IsOffline As Boolean, RetryCount As Integer) As FoodIssuanceReturnObject Implements IFoodDataService.IssueEBTFoodBenefits
        If Not EBTAccounts.ContainsKey(If(FamilyWicID, "")) Then
            Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IsUnrecoverableFailure = True, .EBTResponses = Rejected("NoAccount")}
        End If
        FoodInstruments.ForEach(Sub(fi) SaveWithDetails(fi))
        Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True}
    End Function

    ' Farmers market booklets, participations and seasons
    Public Function SaveFarmersMarketFoodInstruments(Instruments As List(Of FarmersMarketFoodInstrument)) As List(Of Integer) Implements IFoodDataService.SaveFarmersMarketFoodInstruments
        Return Instruments.Select(Function(i) Table(Of FarmersMarketFoodInstrument).Save(i)).ToList()
    End Function

    Public Function GetFarmersMarketFoodInstrumentsByFamily(FamilyID As Integer) As List(Of FarmersMarketFoodInstrument) Implements IFoodDataService.GetFarmersMarketFoodInstrumentsByFamily
        Return Table(Of FarmersMarketFoodInstrument).Where(Function(i) i.FamilyID.GetValueOrDefault() = FamilyID)
    End Function

    Public Sub DeleteFarmersMarketFoodInstruments(IDs As List(Of Integer)) Implements IFoodDataService.DeleteFarmersMarketFoodInstruments
        For Each id In IDs
            Table(Of FarmersMarketFoodInstrument).Remove(id)
        Next
    End Sub

    Public Sub SaveFarmersMarketParticipations(Participations As List(Of FarmersMarketParticipation)) Implements IFoodDataService.SaveFarmersMarketParticipations
        For Each p In Participations
            Table(Of FarmersMarketParticipation).Save(p)
        Next
    End Sub

    Public Function GetAllFarmersMarketSeasons() As List(Of FarmersMarketSeason) Implements IFoodDataService.GetAllFarmersMarketSeasons
        Return Table(Of FarmersMarketSeason).All()
    End Function

    Public Function GetEBTActivityHistory(FamilyID As Integer?, IndividualID As Integer?) As List(Of EBTActivityHistory) Implements IFoodDataService.GetEBTActivityHistory
        Return Table(Of EBTActivityHistory).Where(Function(h) (FamilyID.HasValue AndAlso h.FamilyID = FamilyID.Value) OrElse
                                                      (IndividualID.HasValue AndAlso h.IndividualID.Equals(IndividualID)))
    End Function

    Public Function ReprocessEBTFailure(FailureLogID As Integer, MessageTypeID As Integer) As String Implements IFoodDataService.ReprocessEBTFailure
        ' The stand-in EBT system accepts every message sent again.
        Dim failed = Table(Of EBTActivityHistory).Where(Function(h) h.FailureLogID = FailureLogID AndAlso h.messageTypeID = MessageTypeID)
        If failed.Count = 0 Then Return Nothing
        For Each row In failed
            row.Result = True
            row.DateTime = Date.Now
        Next
        Return "0000"
    End Function

    Public Function SaveAlternateUnitOfMeasure(UnitOfMeasure As AlternateUnitOfMeasure) As Integer Implements IFoodDataService.SaveAlternateUnitOfMeasure
        Return Table(Of AlternateUnitOfMeasure).Save(UnitOfMeasure)
    End Function

    Public Function GetFoodClassificationByID(ID As Integer) As FoodClassification Implements IFoodDataService.GetFoodClassificationByID
        Return Table(Of FoodClassification).Find(ID)
    End Function

    Public Function GetAllFoodClassifications() As List(Of FoodClassification) Implements IFoodDataService.GetAllFoodClassifications
        Return Table(Of FoodClassification).All()
    End Function

    ''' <summary>The food instrument of the delayed-signature entry, as saved with it or by its ID.</summary>
    Private Shared Function InstrumentOf(Entry As DelayedSignatureFoodInstrumentParticipation) As FoodInstrument
        Return If(Entry.FoodInstrument, Table(Of FoodInstrument).Find(Entry.FoodInstrumentID))
    End Function

    ''' <summary>
    ''' The entries still waiting, as the join reads them: each takes its stored participation (signing marks that one deleted,
    ''' and its entries are no longer answered) with the participation's individual.
    ''' </summary>
    Private Shared Function Waiting(Entries As List(Of DelayedSignatureFoodInstrumentParticipation)) As List(Of DelayedSignatureFoodInstrumentParticipation)
        For Each entry In Entries.Where(Function(e) e.DelayedSignatureParticipation IsNot Nothing)
            entry.DelayedSignatureParticipation = If(Table(Of DelayedSignatureParticipation).Find(entry.DelayedSignatureParticipation.ID), entry.DelayedSignatureParticipation)
            entry.DelayedSignatureParticipation.DelayedSignatureIndividual = Table(Of Individual).Find(entry.DelayedSignatureParticipation.IndividualID)
        Next
        Return Entries.Where(Function(e) e.DelayedSignatureParticipation Is Nothing OrElse Not e.DelayedSignatureParticipation.IsDeleted).ToList()
    End Function

    Public Function GetDelayedSignatureFoodInstrumentParticipations(FamilyID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation) Implements IFoodDataService.GetDelayedSignatureFoodInstrumentParticipations
        Return Waiting(Table(Of DelayedSignatureFoodInstrumentParticipation).Where(Function(e) InstrumentOf(e) IsNot Nothing AndAlso InstrumentOf(e).FamilyID.GetValueOrDefault() = FamilyID))
    End Function

    Public Function GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(IndividualID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation) Implements IFoodDataService.GetDelayedSignatureFoodInstrumentParticipationsByIndividualID
        Return Waiting(Table(Of DelayedSignatureFoodInstrumentParticipation).Where(Function(e) e.DelayedSignatureParticipation IsNot Nothing AndAlso e.DelayedSignatureParticipation.IndividualID = IndividualID))
    End Function

    Public Function GetDelayedSignatureFoodInstrumentParticipationsByClinicID(ClinicID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation) Implements IFoodDataService.GetDelayedSignatureFoodInstrumentParticipationsByClinicID
        Return Waiting(Table(Of DelayedSignatureFoodInstrumentParticipation).Where(Function(e) InstrumentOf(e) IsNot Nothing AndAlso InstrumentOf(e).ClinicID.GetValueOrDefault() = ClinicID))
    End Function


    Public Function GetUpc(UPCID As Integer) As UPC Implements IFoodDataService.GetUpc
        Return Table(Of UPC).Find(UPCID)
    End Function

    Public Function UPCPLUExist(Code As String) As Boolean Implements IFoodDataService.UPCPLUExist
        Return Table(Of UPC).Where(Function(u) String.Equals(u.Code, Code, StringComparison.OrdinalIgnoreCase)).Any()
    End Function

    Public Function FindUpcs(Filter As UpcSearchFilter) As List(Of UPC) Implements IFoodDataService.FindUpcs
        Dim has = Function(text As String, part As String) String.IsNullOrEmpty(part) OrElse (text IsNot Nothing AndAlso text.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0)
        Return Table(Of UPC).Where(Function(u) has(u.Code, Filter.UPCCode) AndAlso has(u.Description, Filter.Description) _
            AndAlso (Filter.FoodSubCategoryID = 0 OrElse u.FoodSubcategoryID = Filter.FoodSubCategoryID) _
            AndAlso (Filter.FoodCategoryID = 0 OrElse (u.FoodSubcategory IsNot Nothing AndAlso u.FoodSubcategory.FoodCategoryID = Filter.FoodCategoryID)) _
            AndAlso (Filter.ManufacturerID = 0 OrElse u.ManufacturerID.GetValueOrDefault() = Filter.ManufacturerID) _
            AndAlso (Filter.PricingTierID = 0 OrElse u.FoodSubcategoryPricingTierID.GetValueOrDefault() = Filter.PricingTierID)).OrderBy(Function(u) u.Code).ToList()
    End Function

    Public Function UPCExistsInPriceSurvey(UPCID As Integer) As Boolean Implements IFoodDataService.UPCExistsInPriceSurvey
        Dim upc As UPC = Table(Of UPC).Find(UPCID)
        If upc Is Nothing Then Return False
        Return Table(Of PriceSurvey).Where(Function(s) s.PriceSurveyUpcs IsNot Nothing AndAlso s.PriceSurveyUpcs.Any(Function(p) p.UpcCode = upc.Code)).Any()
    End Function

    Public Function GetUpcAuthorizations(UPCID As Integer) As List(Of UpcAuthorization) Implements IFoodDataService.GetUpcAuthorizations
        Return Table(Of UpcAuthorization).Where(Function(a) a.Upc IsNot Nothing AndAlso a.Upc.ID = UPCID)
    End Function

    Public Function AddOrUpdateUpcAuthorization(Authorization As UpcAuthorization) As Integer Implements IFoodDataService.AddOrUpdateUpcAuthorization
        Return Table(Of UpcAuthorization).Save(Authorization)
    End Function

    Public Function GetFoodSubcategoryPricingTier(ID As Integer) As FoodSubcategoryPricingTier Implements IFoodDataService.GetFoodSubcategoryPricingTier
        Return Table(Of FoodSubcategoryPricingTier).Find(ID)
    End Function

    Public Function GetAllUpcNutritionAssessmentQuestions() As List(Of UpcNutritionAssessmentQuestion) Implements IFoodDataService.GetAllUpcNutritionAssessmentQuestions
        Return Table(Of UpcNutritionAssessmentQuestion).All()
    End Function

    Public Function AddOrUpdateUpcNutritionAssessmentQuestion(Question As UpcNutritionAssessmentQuestion) As Integer Implements IFoodDataService.AddOrUpdateUpcNutritionAssessmentQuestion
        Return Table(Of UpcNutritionAssessmentQuestion).Save(Question)
    End Function

    Public Function GetUpcNutritionAssessmentAnswers(UPCID As Integer) As List(Of UpcNutritionAssessmentAnswer) Implements IFoodDataService.GetUpcNutritionAssessmentAnswers
        Return Table(Of UpcNutritionAssessmentAnswer).Where(Function(a) a.UPC IsNot Nothing AndAlso a.UPC.ID = UPCID)
    End Function

    Public Function AddOrUpdateUpcNutritionAssessmentAnswer(Answer As UpcNutritionAssessmentAnswer) As Integer Implements IFoodDataService.AddOrUpdateUpcNutritionAssessmentAnswer
        Return Table(Of UpcNutritionAssessmentAnswer).Save(Answer)
    End Function

    Public Function GetPricingTiersBySubcatID(FoodSubcategoryID As Integer) As List(Of FoodSubcategoryPricingTier) Implements IFoodDataService.GetPricingTiersBySubcatID
        Return Table(Of FoodSubcategoryPricingTier).Where(Function(t) t.FoodSubcategoryID = FoodSubcategoryID)
    End Function

    Public Function GetAllPricingTiers(IncludeDefaults As Boolean) As List(Of FoodSubcategoryPricingTier) Implements IFoodDataService.GetAllPricingTiers
        Return Table(Of FoodSubcategoryPricingTier).Where(Function(t) IncludeDefaults OrElse Not t.IsDefault)
    End Function

    Public Function SavePricingTiers(Tiers As List(Of FoodSubcategoryPricingTier)) As Boolean Implements IFoodDataService.SavePricingTiers
        For Each tier In Tiers
            Table(Of FoodSubcategoryPricingTier).Save(tier)
        Next
        Return True
    End Function

    Public Function DeletePricingTier(ID As Integer) As Boolean Implements IFoodDataService.DeletePricingTier
        Return Table(Of FoodSubcategoryPricingTier).Remove(ID)
    End Function

    Public Function GetFoodInstrumentRejectionsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of FoodInstrumentRejection) Implements IFoodDataService.GetFoodInstrumentRejectionsByFoodInstrumentID
        Return Table(Of FoodInstrumentRejection).Where(Function(r) r.FoodInstrumentID = FoodInstrumentID)
    End Function

    Public Function GetFoodInstrumentReconciliationExceptionbyId(ID As Integer) As FoodInstrumentReconciliationException Implements IFoodDataService.GetFoodInstrumentReconciliationExceptionbyId
        Return Table(Of FoodInstrumentReconciliationException).Find(ID)
    End Function

    Public Function GetFIReconciliationExceptionBySerialNumber(SerialNumber As String) As List(Of FoodInstrumentReconciliationException) Implements IFoodDataService.GetFIReconciliationExceptionBySerialNumber
        Return Table(Of FoodInstrumentReconciliationException).Where(Function(e) e.PresentedSerialNumber = SerialNumber)
    End Function

    Public Function GetFIReconciliationExceptionByExceptionDate(StartDate As Date, EndDate As Date) As List(Of FoodInstrumentReconciliationException) Implements IFoodDataService.GetFIReconciliationExceptionByExceptionDate
        Return Table(Of FoodInstrumentReconciliationException).Where(Function(e) e.ExceptionDate.Date >= StartDate.Date AndAlso e.ExceptionDate.Date <= EndDate.Date)
    End Function

    Public Function GetEBTVoidbyId(ID As Integer) As EBTVoid Implements IFoodDataService.GetEBTVoidbyId
        Return Table(Of EBTVoid).Find(ID)
    End Function

    Public Function GetFarmersMarketStateEligibility(FiscalYearID As Integer, StateAgencyID As Integer) As FarmersMarketStateEligibility Implements IFoodDataService.GetFarmersMarketStateEligibility
        Return Table(Of FarmersMarketStateEligibility).Where(Function(e) e.FiscalYearID = FiscalYearID AndAlso e.StateAgencyID = StateAgencyID).LastOrDefault()
    End Function

    ''' <summary>Whether the subcategory may be prescribed on that day (no start or end date means no bound).</summary>
    Private Shared Function IsActiveOn(Subcategory As FoodSubcategory, Day As Date) As Boolean
        If Subcategory Is Nothing Then Return False
        Return (Not Subcategory.StartDate.HasValue OrElse Subcategory.StartDate.Value.Date <= Day.Date) AndAlso (Not Subcategory.EndDate.HasValue OrElse Subcategory.EndDate.Value.Date >= Day.Date)
    End Function

    ''' <summary>The journal row of an EBT redemption, a purchase (activity type 305): when, the family, the vendor, the amount paid.</summary>
    Private Shared Function JournalRow(Transaction As EBTRedemptionTransaction) As JournalTransactionHistory
        Dim vendor As Vendor = Table(Of Vendor).Find(Transaction.VendorID)
        Return New JournalTransactionHistory With {.ActivityId = Transaction.ID, .ActivityTypeID = JournalActivityTypes.Purchases, .OccurrenceDate = Transaction.EBTTransactionDateTime,
            .ActivityDescription = "EBT redemption " & Transaction.PaidAmount.ToString("C"), .FamilyWICId = Transaction.FamilyWicID.ToString(),
            .VendorName = vendor?.Name, .VendorWicId = If(vendor Is Nothing, Nothing, vendor.WicId)}
    End Function

    ''' <summary>The vendor's EBT redemptions between the criteria's two days (any vendor when none is given).</summary>
    Private Shared Function VendorRedemptions(Criteria As EBTTransactionByVendorSearchCriteria) As List(Of EBTRedemptionTransaction)
        Return Table(Of EBTRedemptionTransaction).Where(Function(t) (Not Criteria.VendorID.HasValue OrElse t.VendorID = Criteria.VendorID.Value) AndAlso
            t.EBTTransactionDateTime.Date >= Criteria.StartDate.Date AndAlso (Criteria.EndDate = Date.MinValue OrElse t.EBTTransactionDateTime.Date <= Criteria.EndDate.Date))
    End Function

    ''' <summary>The family's living members with a certification that covers today, each with it.</summary>
    Private Shared Function CertifiedMembers(Family As Family) As List(Of Tuple(Of Individual, Certification))
        Dim members As New List(Of Tuple(Of Individual, Certification))
        If Family Is Nothing Then Return members
        For Each member In Table(Of Individual).Where(Function(i) i.FamilyID = Family.ID)
            Dim current = Table(Of Certification).Where(Function(c) c.IndividualID = member.ID AndAlso c.StartDate.Date <= Date.Today AndAlso Date.Today <= c.EndDate.Date).LastOrDefault()
            If current IsNot Nothing Then members.Add(Tuple.Create(member, current))
        Next
        Return members
    End Function

    ''' <summary>The food instruments of the participation month issued in the state agency's clinics.</summary>
    Friend Shared Function MonthInstruments(ParticipationMonthID As Integer, StateAgencyID As Integer) As List(Of FoodInstrument)
        Return Table(Of FoodInstrument).Where(Function(f) f.ParticipationMonthID = ParticipationMonthID AndAlso StateAgencyIDOfClinic(f.ClinicID) = StateAgencyID)
    End Function

    Friend Shared Function IsVoided(Instrument As FoodInstrument) As Boolean
        Return Table(Of FoodInstrumentVoid).Where(Function(v) v.FoodInstrumentID = Instrument.ID).Any()
    End Function

    Public Function GetFoodLastUseDateForFamily(FamilyID As Integer) As Date? Implements IFoodDataService.GetFoodLastUseDateForFamily
        Return Table(Of FoodInstrument).Where(Function(fi) fi.FamilyID.GetValueOrDefault() = FamilyID AndAlso fi.LastUseDate.HasValue).Select(Function(fi) fi.LastUseDate).Max()
    End Function

    Public Sub SaveAlternatingQuantityDefinition(FoodClassificationID As Integer, Quantities As List(Of FoodAlternatingQuantity)) Implements IFoodDataService.SaveAlternatingQuantityDefinition
        For Each kept In Table(Of FoodAlternatingQuantity).Where(Function(q) q.FoodClassificationID = FoodClassificationID)
            Table(Of FoodAlternatingQuantity).Remove(kept.ID)
        Next
        For Each quantity In Quantities
            quantity.ID = 0
            quantity.FoodClassificationID = FoodClassificationID
            Table(Of FoodAlternatingQuantity).Save(quantity)
        Next
    End Sub

    Public Function GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID As Integer) As List(Of FoodAlternatingQuantity) Implements IFoodDataService.GetAlternatingQuantitiesByFoodClassificationID
        ' Each with the maximum quantity of its food in the package, as a read joins it (the page saves none).
        Dim quantities = Table(Of FoodAlternatingQuantity).Where(Function(q) q.FoodClassificationID = FoodClassificationID)
        quantities.ForEach(Sub(q) q.MaximumQuantity = GetMaximumFoodQuantityBySubCategory(FoodClassificationID, q.FoodSubcategoryID))
        Return quantities
    End Function

    ''' <summary>The check images the bank sent, kept in the CheckImageDirectory folder as {serial}_front.* and {serial}_back.*.</summary>
    Public Function GetCheckImage(SerialNumber As Integer) As Tuple(Of Byte(), Byte()) Implements IFoodDataService.GetCheckImage
        Dim folder = If(ConfigurationManager.AppSettings("CheckImageDirectory"), "")
        Dim side = Function(name As String) As Byte()
                       If Not Directory.Exists(folder) Then Return Nothing
                       Dim found = Directory.GetFiles(folder, SerialNumber & "_" & name & ".*").FirstOrDefault()
                       Return If(found Is Nothing, Nothing, File.ReadAllBytes(found))
                   End Function
        Return Tuple.Create(side("front"), side("back"))
    End Function

    Public Function GetFormulaInventoryFoodInstrumentIDsWithSignaturePending(ClinicID As Integer, CAPWarehouse As Boolean) As List(Of Integer) Implements IFoodDataService.GetFormulaInventoryFoodInstrumentIDsWithSignaturePending
        Return Table(Of FormulaInventoryFoodInstrument).Where(Function(f) f.ClinicID = ClinicID AndAlso f.IsCAPWarehouse = CAPWarehouse).
            Where(Function(f) Not If(Table(Of FoodInstrument).Find(f.FoodInstrumentID)?.SignatureID, 0) > 0).Select(Function(f) f.FoodInstrumentID).Distinct().ToList()
    End Function

    ''' <summary>
    ''' Replaces the stored instrument's details when they are still the ones the caller read
    ''' (same subcategories and quantities); otherwise nothing changes and a concurrent operation
    ''' is reported.
    ''' </summary>
    Public Function ReplaceFoodInstrumentDetails(FoodInstrumentID As Integer, OriginalDetails As List(Of FoodInstrumentDetail), NewDetails As List(Of FoodInstrumentDetail)) As FoodIssuanceReturnObject Implements IFoodDataService.ReplaceFoodInstrumentDetails
        Dim instrument = Table(Of FoodInstrument).Find(FoodInstrumentID)
        If instrument Is Nothing Then Return New FoodIssuanceReturnObject With {.ConcurrentOperationDetected = True}
        Dim key = Function(d As FoodInstrumentDetail) d.FoodSubcategoryID & ":" & d.Quantity
        Dim stored = If(instrument.FoodInstrumentDetails, New List(Of FoodInstrumentDetail)).Select(key).OrderBy(Function(k) k).ToList()
        Dim read = If(OriginalDetails, New List(Of FoodInstrumentDetail)).Select(key).OrderBy(Function(k) k).ToList()
        If Not stored.SequenceEqual(read) Then Return New FoodIssuanceReturnObject With {.ConcurrentOperationDetected = True}
        instrument.FoodInstrumentDetails = NewDetails
        SaveWithDetails(instrument)
        Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True}
    End Function

    Public Function GetIndividualIDsWithPendingDelayedSignatureParticipations(IndividualIDs As List(Of Integer)) As List(Of Integer) Implements IFoodDataService.GetIndividualIDsWithPendingDelayedSignatureParticipations
        Return Table(Of DelayedSignatureParticipation).Where(Function(p) Not p.IsDeleted AndAlso Not p.IsDisregarded AndAlso IndividualIDs.Contains(p.IndividualID)).Select(Function(p) p.IndividualID).Distinct().ToList()
    End Function

    Public Function GetFoodPrescriptionsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of FoodPrescription) Implements IFoodDataService.GetFoodPrescriptionsByIndividualIDs
        Dim ids = If(IndividualIDs, New List(Of Integer))
        Return Table(Of FoodPrescription).Where(Function(p) ids.Contains(p.IndividualID))
    End Function

    Public Function SaveFoodPrescription(Prescription As FoodPrescription) As Integer Implements IFoodDataService.SaveFoodPrescription
        Return Table(Of FoodPrescription).Save(Prescription)
    End Function

    Public Function SaveFoodDistributionRuleMaximumQuantityPerFI(Rule As FoodDistributionRuleMaximumQuantityPerFI) As Integer Implements IFoodDataService.SaveFoodDistributionRuleMaximumQuantityPerFI
        Return Table(Of FoodDistributionRuleMaximumQuantityPerFI).Save(Rule)
    End Function

    Public Function SaveMaximumQuantityPerFI(Maximum As Lookup.MaximumQuantityPerFI) As Integer Implements IFoodDataService.SaveMaximumQuantityPerFI
        Return Table(Of Lookup.MaximumQuantityPerFI).Save(Maximum)
    End Function

    Public Function GetFoodPurchaseSizes(FoodSubcategoryID As Integer) As List(Of FoodPurchaseSize) Implements IFoodDataService.GetFoodPurchaseSizes
        Return Table(Of FoodPurchaseSize).Where(Function(s) s.FoodSubcategoryID = FoodSubcategoryID)
    End Function

    Public Function SaveFoodPurchaseSize(PurchaseSize As FoodPurchaseSize) As Integer Implements IFoodDataService.SaveFoodPurchaseSize
        Return Table(Of FoodPurchaseSize).Save(PurchaseSize)
    End Function

    Public Function DeleteFoodPurchaseSize(ID As Integer) As Boolean Implements IFoodDataService.DeleteFoodPurchaseSize
        Return Table(Of FoodPurchaseSize).Remove(ID)
    End Function

    Public Function GetFoodSubcategoryAuthorizations(FoodCategoryID As Integer, FoodSubcategoryID As Integer) As List(Of FoodSubcategoryAuthorization) Implements IFoodDataService.GetFoodSubcategoryAuthorizations
        Return Table(Of FoodSubcategoryAuthorization).Where(Function(a) a.FoodSubcategoryID = FoodSubcategoryID AndAlso a.FoodCategoryID = FoodCategoryID)
    End Function

    Public Function SaveFoodSubcategoryAuthorization(Authorization As FoodSubcategoryAuthorization) As Integer Implements IFoodDataService.SaveFoodSubcategoryAuthorization
        Return Table(Of FoodSubcategoryAuthorization).Save(Authorization)
    End Function

    Public Function DeleteFoodSubcategoryAuthorization(ID As Integer) As Boolean Implements IFoodDataService.DeleteFoodSubcategoryAuthorization
        Return Table(Of FoodSubcategoryAuthorization).Remove(ID)
    End Function

    Public Function SaveFoods(Foods As List(Of Food)) As Boolean Implements IFoodDataService.SaveFoods
        For Each f In If(Foods, New List(Of Food))
            Table(Of Food).Save(f)
        Next
        Return True
    End Function

    Private Shared ReadOnly s_SerialNumberLock As New Object
    ''' <summary>The last serial number handed out by ReserveFoodInstrumentSerialNumbers.</summary>
    Private Shared s_LastReservedSerialNumber As Decimal

    Public Function ReserveFoodInstrumentSerialNumbers(ServerID As Integer, Count As Integer) As Decimal Implements IFoodDataService.ReserveFoodInstrumentSerialNumbers
        SyncLock s_SerialNumberLock
            Dim lastUsed As Decimal = Math.Max(s_LastReservedSerialNumber, Table(Of FoodInstrument).All().Select(Function(fi) fi.SerialNumber).DefaultIfEmpty(0D).Max())
            s_LastReservedSerialNumber = lastUsed + Math.Max(Count, 0)
            Return lastUsed + 1
        End SyncLock
    End Function

    Public Function SaveDelayedSignatureFoodInstrumentParticipations(Entries As List(Of DelayedSignatureFoodInstrumentParticipation)) As List(Of Integer) Implements IFoodDataService.SaveDelayedSignatureFoodInstrumentParticipations
        Dim ids As New List(Of Integer)
        For Each entry In If(Entries, New List(Of DelayedSignatureFoodInstrumentParticipation))
            If entry.FoodInstrument Is Nothing Then entry.FoodInstrument = Table(Of FoodInstrument).Find(entry.FoodInstrumentID)
            ids.Add(Table(Of DelayedSignatureFoodInstrumentParticipation).Save(entry))
        Next
        Return ids
    End Function

    Public Function GetDelayedSignatureFMFoodInstrumentFMParticipations(FamilyID As Integer?, IndividualID As Integer?, ClinicID As Integer?) As List(Of DelayedSignatureFMFoodInstrumentFMParticipation) Implements IFoodDataService.GetDelayedSignatureFMFoodInstrumentFMParticipations
        Return Table(Of DelayedSignatureFMFoodInstrumentFMParticipation).Where(
            Function(e)
                Dim fi = If(e.FarmersMarketFoodInstrument, Table(Of FarmersMarketFoodInstrument).Find(e.FarmersMarketFoodInstrumentID))
                Dim individual = If(e.DelayedSignatureFarmersMarketParticipation Is Nothing, If(fi Is Nothing, 0, fi.IndividualID), e.DelayedSignatureFarmersMarketParticipation.IndividualID)
                Return (Not FamilyID.HasValue OrElse (fi IsNot Nothing AndAlso fi.FamilyID.GetValueOrDefault() = FamilyID.Value)) AndAlso
                       (Not IndividualID.HasValue OrElse individual = IndividualID.Value) AndAlso
                       (Not ClinicID.HasValue OrElse (fi IsNot Nothing AndAlso fi.ClinicID = ClinicID.Value))
            End Function)
    End Function

    Public Function SaveDelayedSignatureFMFoodInstrumentFMParticipations(Entries As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)) As Boolean Implements IFoodDataService.SaveDelayedSignatureFMFoodInstrumentFMParticipations
        For Each entry In If(Entries, New List(Of DelayedSignatureFMFoodInstrumentFMParticipation))
            If entry.FarmersMarketFoodInstrument Is Nothing Then entry.FarmersMarketFoodInstrument = Table(Of FarmersMarketFoodInstrument).Find(entry.FarmersMarketFoodInstrumentID)
            Table(Of DelayedSignatureFMFoodInstrumentFMParticipation).Save(entry)
        Next
        Return True
    End Function

    Public Function SaveDelayedSignatureFarmersMarketParticipations(Participations As List(Of DelayedSignatureFarmersMarketParticipation)) As Boolean Implements IFoodDataService.SaveDelayedSignatureFarmersMarketParticipations
        For Each participation In If(Participations, New List(Of DelayedSignatureFarmersMarketParticipation))
            Dim entries = If(participation.FarmersMarketParticipationToFarmersMarketFoodInstruments, New List(Of DelayedSignatureFMFoodInstrumentFMParticipation))
            participation.FarmersMarketParticipationToFarmersMarketFoodInstruments = Nothing
            Table(Of DelayedSignatureFarmersMarketParticipation).Save(participation)
            For Each entry In entries
                entry.DelayedSignatureFarmersMarketParticipation = participation
                If entry.FarmersMarketFoodInstrument Is Nothing Then entry.FarmersMarketFoodInstrument = Table(Of FarmersMarketFoodInstrument).Find(entry.FarmersMarketFoodInstrumentID)
                Table(Of DelayedSignatureFMFoodInstrumentFMParticipation).Save(entry)
            Next
        Next
        Return True
    End Function

    Public Function SaveDelayedSignatureParticipation(Participation As DelayedSignatureParticipation) As Integer Implements IFoodDataService.SaveDelayedSignatureParticipation
        Participation.ParticipationToFoodInstruments = Nothing
        Return Table(Of DelayedSignatureParticipation).Save(Participation)
    End Function

    Public Function SignFoodInstruments(SignatureID As Integer, FoodInstrumentIDs As List(Of Integer), Participations As List(Of DelayedSignatureParticipation)) As Boolean Implements IFoodDataService.SignFoodInstruments
        For Each instrument In Table(Of FoodInstrument).Where(Function(f) FoodInstrumentIDs IsNot Nothing AndAlso FoodInstrumentIDs.Contains(f.ID))
            instrument.SignatureID = SignatureID
        Next
        ' Each participation is counted now; the stored one that waited is done with.
        For Each waited In If(Participations, New List(Of DelayedSignatureParticipation))
            Table(Of Participation).Save(New Participation With {.IndividualID = waited.IndividualID, .ParticipationMonthID = waited.ParticipationMonthID, .OperationalParticipationMonthID = waited.OperationalParticipationMonthID,
                                                                 .IsFoster = waited.IsFoster, .IsDisregarded = waited.IsDisregarded, .FoodClassificationID = waited.FoodClassificationID})
            Dim stored = Table(Of DelayedSignatureParticipation).Find(waited.ID)
            If stored IsNot Nothing Then stored.IsDeleted = True
        Next
        Return True
    End Function

    Public Function GetReturnedFormula(ID As Integer) As ReturnedFormula Implements IFoodDataService.GetReturnedFormula
        Dim found = Table(Of ReturnedFormula).Find(ID)
        If found Is Nothing Then Return Nothing
        For Each issued In If(found.ReturnedFormulaIssuedFoodInstruments, New List(Of ReturnedFormulaIssuedFoodInstrument))
            If issued.FoodInstrument Is Nothing Then issued.FoodInstrument = Table(Of FoodInstrument).Find(issued.FoodInstrumentID)
        Next
        For Each voided In If(found.ReturnedFormulaVoidFoodInstruments, New List(Of ReturnedFormulaVoidFoodInstrument))
            If voided.FoodInstrument Is Nothing Then voided.FoodInstrument = Table(Of FoodInstrument).Find(voided.FoodInstrumentID)
        Next
        Return found
    End Function

    Public Function SaveReturnedFormula(Returned As ReturnedFormula, MidMonthIncrease As MidMonthIssuedFormula) As Integer Implements IFoodDataService.SaveReturnedFormula
        If MidMonthIncrease IsNot Nothing Then
            Table(Of MidMonthIssuedFormula).Save(MidMonthIncrease)
            Returned.IncreasedFormulaIssuance = MidMonthIncrease
        End If
        Return Table(Of ReturnedFormula).Save(Returned)
    End Function

    Public Function GetReturnedFoodSubCategoryDescription(ReturnedInventoryTransactionID As Integer) As String Implements IFoodDataService.GetReturnedFoodSubCategoryDescription
        Dim returned = Table(Of ReturnedFormula).Where(Function(r) r.ReturnedInventoryTransactionID.GetValueOrDefault() = ReturnedInventoryTransactionID).FirstOrDefault()
        If returned Is Nothing Then Return Nothing
        Dim subcategory = Table(Of FoodSubcategory).Find(returned.FoodSubcategoryID)
        Return If(subcategory IsNot Nothing, subcategory.Description, returned.FoodSubCategoryDescription)
    End Function

    Public Function SaveEBTBenefitReconciliationException(Exception As Lookup.EBTBenefitReconciliationException) As Integer Implements IFoodDataService.SaveEBTBenefitReconciliationException
        Return Table(Of Lookup.EBTBenefitReconciliationException).Save(Exception)
    End Function

    Public Function GetEBTBenefitActivities(StartDate As Date, EndDate As Date) As List(Of EBTBenefitActivity) Implements IFoodDataService.GetEBTBenefitActivities
        Dim activities As New List(Of EBTBenefitActivity)
        For Each fi In Table(Of FoodInstrument).Where(Function(f) f.IssuedFormat = FoodInstrumentIssuedFormat.EBT AndAlso f.IssuedDate.HasValue AndAlso f.IssuedDate.Value.Date >= StartDate.Date AndAlso f.IssuedDate.Value.Date <= EndDate.Date)
            activities.Add(New EBTBenefitActivity With {.FoodInstrument = fi, .ActivityDate = fi.IssuedDate.Value,
                .FirstUseDate = fi.FirstUseDate.GetValueOrDefault(), .LastUseDate = fi.LastUseDate.GetValueOrDefault(),
                .Details = fi.FoodInstrumentDetails})
        Next
        For Each void In Table(Of EBTVoid).Where(Function(v) v.FirstUseDate.Date >= StartDate.Date AndAlso v.FirstUseDate.Date <= EndDate.Date)
            activities.Add(New EBTBenefitActivity With {.IsVoid = True, .ActivityDate = void.FirstUseDate, .FirstUseDate = void.FirstUseDate,
                .Details = void.EBTVoidDetails.Select(Function(d) New FoodInstrumentDetail With {.FoodSubcategoryID = d.FoodSubcategoryID, .Quantity = d.Quantity}).ToList()})
        Next
        Return activities
    End Function

    Public Function SaveFarmersMarketFIAndParticipations(Entries As List(Of FarmersMarketFIAndParticipation)) As FarmersMarketIssuanceReturnObject Implements IFoodDataService.SaveFarmersMarketFIAndParticipations
        Dim result As New FarmersMarketIssuanceReturnObject
        For Each entry In If(Entries, New List(Of FarmersMarketFIAndParticipation))
            Dim instrumentIDs = If(entry.FMFoodInstruments, New List(Of FarmersMarketFoodInstrument)).Select(Function(i) Table(Of FarmersMarketFoodInstrument).Save(i)).ToList()
            result.FarmersMarketFoodInstrumentIDs.AddRange(instrumentIDs)
            If entry.Participation Is Nothing Then Continue For
            Dim participationID = Table(Of FarmersMarketParticipation).Save(entry.Participation)
            Dim links = If(entry.Participation.ParticipationToFarmersMarketFoodInstruments, New List(Of FarmersMarketFoodInstrumentParticipation))
            For i As Integer = 0 To links.Count - 1
                links(i).FarmersMarketParticipationID = participationID
                If i < instrumentIDs.Count Then links(i).FarmersMarketFoodInstrumentID = instrumentIDs(i)
                Table(Of FarmersMarketFoodInstrumentParticipation).Save(links(i))
            Next
            result.FarmersMarketParticipationIDs.Add(participationID)
        Next
        Return result
    End Function



    Public Function GetLocalAgencyClinicsFoodCost(LocalAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of FoodCostReport) Implements IFoodDataService.GetLocalAgencyClinicsFoodCost
        Dim clinicIDs = Table(Of Clinic).Where(Function(c) c.LocalAgencyID = LocalAgencyID).Select(Function(c) c.ID).ToList()
        Return Table(Of FoodInstrument).Where(Function(f) f.ClinicID.HasValue AndAlso clinicIDs.Contains(f.ClinicID.Value) AndAlso f.FirstUseDate.HasValue AndAlso
                                                  f.FirstUseDate.Value.Date >= StartDate.Date AndAlso f.FirstUseDate.Value.Date <= EndDate.Date).
            GroupBy(Function(f) f.ClinicID.Value).
            Select(Function(g) New FoodCostReport With {.ClinicID = g.Key, .FoodCost = g.Sum(Function(f) f.PaidAmount.GetValueOrDefault()),
                                                        .ParticipantCount = g.Where(Function(f) f.FamilyID.HasValue).Select(Function(f) f.FamilyID.Value).Distinct().Count()}).ToList()
    End Function

    Public Function SaveEBTRedemptionOverride(Override As EBTRedemptionOverride) As Integer Implements IFoodDataService.SaveEBTRedemptionOverride
        Dim detail = Table(Of EBTRedemptionTransactionDetail).Find(Override.EBTRedemptionTransactionDetailID)
        If detail IsNot Nothing Then
            detail.PaidAmount = Override.TotalPayment
            Table(Of EBTRedemptionTransactionDetail).Save(detail)
        End If
        Return Table(Of EBTRedemptionOverride).Save(Override)
    End Function

    Public Function GetFarmersMarketVendors(FarmersMarketSeasonID As Integer) As List(Of FarmersMarketVendor) Implements IFoodDataService.GetFarmersMarketVendors
        Return Table(Of FarmersMarketVendor).Where(Function(v) v.FarmersMarketSeasonID = FarmersMarketSeasonID)
    End Function

    Public Sub SaveFarmersMarketVendors(Vendors As List(Of FarmersMarketVendor)) Implements IFoodDataService.SaveFarmersMarketVendors
        For Each vendor In If(Vendors, New List(Of FarmersMarketVendor))
            Dim id = Table(Of FarmersMarketVendor).Save(vendor)
            Dim sameFarmer = Table(Of FarmersMarketVendor).Where(Function(v) v.FarmerStamp = vendor.FarmerStamp AndAlso v.FarmerID <> 0).FirstOrDefault()
            Dim sameMarket = Table(Of FarmersMarketVendor).Where(Function(v) v.MarketStamp = vendor.MarketStamp AndAlso v.MarketID <> 0).FirstOrDefault()
            vendor.ID = id
            vendor.FarmerID = If(sameFarmer Is Nothing, id, sameFarmer.FarmerID)
            vendor.MarketID = If(sameMarket Is Nothing, id, sameMarket.MarketID)
            Table(Of FarmersMarketVendor).Save(vendor)
        Next
    End Sub

    Public Function GetEBTRedemptionTransactionDetails(EBTRedemptionTransactionID As Integer) As Tuple(Of EBTRedemptionTransaction, Tuple(Of String, String, String)) Implements IFoodDataService.GetEBTRedemptionTransactionDetails
        Dim transaction = Table(Of EBTRedemptionTransaction).Find(EBTRedemptionTransactionID)
        If transaction Is Nothing Then Return Nothing
        If transaction.EBTRedemptionTransactionDetails Is Nothing Then transaction.EBTRedemptionTransactionDetails = Table(Of EBTRedemptionTransactionDetail).Where(Function(d) d.EBTRedemptionTransactionID = EBTRedemptionTransactionID)
        Dim holder = Table(Of Individual).Find(transaction.IndividualID)
        Dim card = Table(Of Item).Find(transaction.EBTCardInventoryItemID)
        Return Tuple.Create(transaction, Tuple.Create(If(holder Is Nothing, String.Empty, holder.FirstName), If(holder Is Nothing, String.Empty, holder.LastName),
                                                      If(card Is Nothing, String.Empty, If(card.SerialNumber, card.WICSerialNumber))))
    End Function

End Class
