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
        Throw Lacks("link from Product to its food subcategories")
    End Function

    Public Function GetMostRecentFIbyFamilyID(FamilyID As Integer, RangeFrom As Date, RangeTo As Date) As FoodInstrument Implements IFoodDataService.GetMostRecentFIbyFamilyID
        Return Table(Of FoodInstrument).Where(Function(fi) fi.FamilyID = FamilyID AndAlso fi.FirstUseDate <= RangeTo AndAlso fi.LastUseDate.HasValue AndAlso fi.LastUseDate.Value >= RangeFrom).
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
        Return Answer(Nothing)
    End Function

    Public Function ReplaceEBTCard(Request As EBTCardReplacementRequest) As EBTResponseMessage Implements IFoodDataService.ReplaceEBTCard
        If Not EBTCards.ContainsKey(If(Request.FamilyIdentifier, "")) Then Return Answer("NoCard")
        EBTCards(Request.FamilyIdentifier) = Date.Now
        Return Answer(Nothing)
    End Function

    Public Function ReplaceEBTFarmersMarketCard(Request As EBTCardReplacementRequest) As EBTResponseMessage Implements IFoodDataService.ReplaceEBTFarmersMarketCard
        Return ReplaceEBTCard(Request)
    End Function

    Public Function UnlockEBTCardPIN(Request As EBTUnlockPINRequest) As EBTResponseMessage Implements IFoodDataService.UnlockEBTCardPIN
        Return Answer(If(EBTCards.ContainsKey(If(Request.FamilyIdentifier, "")), Nothing, "NoCard"))
    End Function

    Public Function UpdateEBTCardStatus(Request As EBTUpdateCardStatusRequest) As EBTResponseMessage Implements IFoodDataService.UpdateEBTCardStatus
        Throw Lacks("EBTUpdateCardStatusRequest members (card number, issuance, reason)")
    End Function

    Public Function UpdateEBTFarmersMarketCardStatus(Request As EBTUpdateCardStatusRequest) As EBTResponseMessage Implements IFoodDataService.UpdateEBTFarmersMarketCardStatus
        Throw Lacks("EBTUpdateCardStatusRequest members (card number, issuance, reason)")
    End Function

    Public Function DeactivateEBTCardLocalOnly(Request As EBTUpdateCardStatusRequest) As Integer Implements IFoodDataService.DeactivateEBTCardLocalOnly
        Throw Lacks("EBTUpdateCardStatusRequest members (card number, issuance, reason)")
    End Function

    Public Function GetCardIssuances(Filter As EBTCardIssuanceFilter) As CardIssuanceHistory(Of CardIssuance, CardDeactivation) Implements IFoodDataService.GetCardIssuances
        Throw Lacks("EBTCardIssuanceFilter members (family or foster child) or card numbers on CardIssuance")
    End Function

    Public Function GetFarmersMarketCardIssuances(Filter As EBTCardIssuanceFilter) As CardIssuanceHistory(Of FarmersMarketCardIssuance, FarmersMarketCardDeactivation) Implements IFoodDataService.GetFarmersMarketCardIssuances
        Throw Lacks("EBTCardIssuanceFilter members (family or foster child) or card numbers on FarmersMarketCardIssuance")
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

    ''' <summary>The EBT host's answer: a success, or the failure of that error code.</summary>
    Private Shared Function Answer(ErrorCode As String) As EBTResponseMessage
        Return New EBTResponseMessage With {.IsSuccess = ErrorCode Is Nothing, .ErrorCode = ErrorCode}
    End Function

    ''' <summary>Keeps the farmers' market food instrument as issued at the clinic when the account exists.</summary>
    Private Shared Function IssueFMBenefits(ClinicID As Integer, AccountNumber As String, FoodInstrument As FarmersMarketFoodInstrument) As FoodIssuanceReturnObject
        If Not EBTAccounts.ContainsKey(If(AccountNumber, "")) Then
            Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IsUnrecoverableFailure = True, .EBTResponses = New List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest)) From {New EBTRequestResponsePair(Of EBTAdjustBenefitsRequest) With {.Response = New EBTResponseMessage With {.ErrorCode = "NoAccount"}}}}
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
        Return Table(Of Product).Find(CInt(ProductID))
    End Function

    Public Function GetAllFoodCategories() As List(Of FoodCategory) Implements IFoodDataService.GetAllFoodCategories
        Return Table(Of FoodCategory).All()
    End Function

    Public Function GetAllAllowablePerClassification(FoodClassificationID As Integer) As Object Implements IFoodDataService.GetAllAllowablePerClassification
        Throw Lacks("FoodCategory data behind GetAllAllowablePerClassification")
    End Function

    Public Function GetFoodSubcategory(FoodSubcategoryID As Integer) As FoodSubcategory Implements IFoodDataService.GetFoodSubcategory
        Return Table(Of FoodSubcategory).Find(CInt(FoodSubcategoryID))
    End Function

    Public Function GetAllFoodSubcategoriesAllowed(ID As Integer) As IList(Of FoodSubcategory) Implements IFoodDataService.GetAllFoodSubcategoriesAllowed
        Throw Lacks("FoodSubcategory data behind GetAllFoodSubcategoriesAllowed")
    End Function

    Public Function GetFoodSubcategoriesActiveNow(ID As Integer) As List(Of FoodSubcategory) Implements IFoodDataService.GetFoodSubcategoriesActiveNow
        Throw Lacks("FoodSubcategory data behind GetFoodSubcategoriesActiveNow")
    End Function

    Public Function GetFoodSubcategoryMaintenanceONLY(ID As Integer) As Object Implements IFoodDataService.GetFoodSubcategoryMaintenanceONLY
        Throw Lacks("FoodSubcategory data behind GetFoodSubcategoryMaintenanceONLY")
    End Function

    Public Function GetFoodSubcategories(ID As Integer) As List(Of FoodSubcategory) Implements IFoodDataService.GetFoodSubcategories
        Throw Lacks("FoodSubcategory data behind GetFoodSubcategories")
    End Function

    Public Function GetOverrideHistory(ID As Integer) As List(Of FoodInstrumentOverrideWithVendor) Implements IFoodDataService.GetOverrideHistory
        Throw Lacks("FoodInstrument data behind GetOverrideHistory")
    End Function

    Public Function UpdatePrintDates(FoodInstrumentsList As Object) As Boolean Implements IFoodDataService.UpdatePrintDates
        Throw Lacks("FoodInstrument data behind UpdatePrintDates")
    End Function

    Public Function GetFoodInstrumentBySerialNumber(SerialNumber As Object) As Object Implements IFoodDataService.GetFoodInstrumentBySerialNumber
        Throw Lacks("FoodInstrument data behind GetFoodInstrumentBySerialNumber")
    End Function

    Public Function GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart As Object, DateCounterEnd As Object, ClinicIDList As Object) As Object Implements IFoodDataService.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList
        Throw Lacks("FoodInstrument data behind GetFoodInstrumentIssuanceByDateRangeAndClinicIDList")
    End Function

    Public Function GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID As Integer) As Object Implements IFoodDataService.GetIssuedOrPreviouslyIssuedFoodInstrumentCount
        Throw Lacks("FoodInstrument data behind GetIssuedOrPreviouslyIssuedFoodInstrumentCount")
    End Function

    Public Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As String, ToList As List(Of FoodInstrument), CashValue As Integer) As FoodIssuanceReturnObject Implements IFoodDataService.IssueEBTFoodBenefitsByMockParticipantIdentifier
        Throw Lacks("FoodInstrument data behind IssueEBTFoodBenefitsByMockParticipantIdentifier")
    End Function

    Public Function CreateFINumberString(FoodInstruments As Object) As String Implements IFoodDataService.CreateFINumberString
        Throw Lacks("FoodInstrument data behind CreateFINumberString")
    End Function

    Public Function IssueFoodInstruments(DisconnectedServerID As Integer, NewFoodInstruments As Object, Arg2 As Object, Online As Object) As Boolean Implements IFoodDataService.IssueFoodInstruments
        Throw Lacks("FoodInstrument data behind IssueFoodInstruments")
    End Function

    Public Function CalculateTotalRedemptionAmount(GetStateAgencyID As Integer, ID As Integer) As Object Implements IFoodDataService.CalculateTotalRedemptionAmount
        Throw Lacks("EBTRedemptionTransaction data behind CalculateTotalRedemptionAmount")
    End Function

    Public Function GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID As Integer) As EBTRedemptionTransaction Implements IFoodDataService.GetEBTRedemptionTransactionByID
        Return Table(Of EBTRedemptionTransaction).Find(CInt(EBTRedemptionTransactionID))
    End Function

    Public Function GetAllEBTTransactionDetailsForClinicView(StartDate As Date, EndDate As Date, ID As Integer) As Object Implements IFoodDataService.GetAllEBTTransactionDetailsForClinicView
        Throw Lacks("EBTRedemptionTransaction data behind GetAllEBTTransactionDetailsForClinicView")
    End Function

    Public Function GetAllEBTTransactionDetailsForVendorView(Filter As Object) As List(Of JournalTransactionHistory) Implements IFoodDataService.GetAllEBTTransactionDetailsForVendorView
        Throw Lacks("EBTRedemptionTransaction data behind GetAllEBTTransactionDetailsForVendorView")
    End Function

    Public Function GetAllEBTTransactionCountForVendorView(Filter As Object) As Object Implements IFoodDataService.GetAllEBTTransactionCountForVendorView
        Throw Lacks("EBTRedemptionTransaction data behind GetAllEBTTransactionCountForVendorView")
    End Function

    Public Function GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID As Integer) As EBTRedemptionTransactionDetail Implements IFoodDataService.GetEBTRedemptionTransactionDetail
        Return Table(Of EBTRedemptionTransactionDetail).Find(CInt(EBTRedemptionTransactionDetailID))
    End Function

    Public Function GetMaximumFoodQuantityBySubCategory(ID As Integer, ID2 As Integer) As Object Implements IFoodDataService.GetMaximumFoodQuantityBySubCategory
        Throw Lacks("Food data behind GetMaximumFoodQuantityBySubCategory")
    End Function

    Public Function UpdateFoodListByFoodCategory(FoodClassificationID As Integer, ID As Integer, MaximumQuantity As Object, Quantity As Object) As Boolean Implements IFoodDataService.UpdateFoodListByFoodCategory
        Throw Lacks("Food data behind UpdateFoodListByFoodCategory")
    End Function

    Public Function GetFoodsByFoodClassificationIDMaintenanceONLY(ID As Integer) As List(Of Food) Implements IFoodDataService.GetFoodsByFoodClassificationIDMaintenanceONLY
        Throw Lacks("Food data behind GetFoodsByFoodClassificationIDMaintenanceONLY")
    End Function

    Public Function GetFoodsForAllSubcategories() As List(Of Food) Implements IFoodDataService.GetFoodsForAllSubcategories
        Throw Lacks("Food data behind GetFoodsForAllSubcategories")
    End Function

    Public Function GetFoodsByFoodClassificationID(FoodClassificationID As Integer) As Object Implements IFoodDataService.GetFoodsByFoodClassificationID
        Throw Lacks("Food data behind GetFoodsByFoodClassificationID")
    End Function

    Public Function GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID As Integer, FoodCategoryID As Integer, MedicallyPrescribedSubcatIDs As Object) As List(Of FoodSubcategory) Implements IFoodDataService.GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory
        Throw Lacks("Food data behind GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory")
    End Function

    Public Function GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Food Implements IFoodDataService.GetFoodByFoodClassificationAndFoodSubcategory
        Throw Lacks("Food data behind GetFoodByFoodClassificationAndFoodSubcategory")
    End Function

    Public Function GetFoodsBySubcategoryMaintenanceONLY(ID As Integer) As List(Of Food) Implements IFoodDataService.GetFoodsBySubcategoryMaintenanceONLY
        Throw Lacks("Food data behind GetFoodsBySubcategoryMaintenanceONLY")
    End Function

    Public Function GetDefaultFoodPrescription(FoodClassificationID As Integer) As Object Implements IFoodDataService.GetDefaultFoodPrescription
        Throw Lacks("Food data behind GetDefaultFoodPrescription")
    End Function

    Public Function GetAllAllowableFood(FoodClassificationID As Integer) As Object Implements IFoodDataService.GetAllAllowableFood
        Throw Lacks("Food data behind GetAllAllowableFood")
    End Function

    Public Function GetIssuedFormulaFromInventoryOrWarehouse(ClinicID As Integer, LocalAgencyID As Integer, StateAgencyID As Integer, FamilyWICID As Integer, StartDate As Date, EndDate As Date, IsIncludeFormulaWareHouse As Object) As Object Implements IFoodDataService.GetIssuedFormulaFromInventoryOrWarehouse
        Throw Lacks("FormulaIssued data behind GetIssuedFormulaFromInventoryOrWarehouse")
    End Function

    Public Function GetAllManualTemplateTypes() As List(Of ManualTemplate) Implements IFoodDataService.GetAllManualTemplateTypes
        Return Table(Of ManualTemplate).All()
    End Function

    Public Function GetEligibleFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance) Implements IFoodDataService.GetEligibleFoodInstrumentIssuanceMembers
        Throw Lacks("FoodInstrumentIssuance link to a family")
    End Function

    Public Function GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance) Implements IFoodDataService.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers
        Throw Lacks("FoodInstrumentIssuance link to a family")
    End Function

    Public Function GetFamilyIssuanceDays(FamilyID As Integer) As List(Of FamilyIssuanceDay) Implements IFoodDataService.GetFamilyIssuanceDays
        Throw Lacks("FamilyIssuanceDay.FamilyID")
    End Function

    Public Function GetAllDelayedSignatureFoodInstruments() As List(Of FoodInstrument) Implements IFoodDataService.GetAllDelayedSignatureFoodInstruments
        Throw Lacks("FoodInstrument delayed-signature flag")
    End Function

    Public Function GetAllDelayedSignatureFarmersMarketFoodInstruments() As List(Of FarmersMarketFoodInstrument) Implements IFoodDataService.GetAllDelayedSignatureFarmersMarketFoodInstruments
        Throw Lacks("FarmersMarketFoodInstrument delayed-signature flag")
    End Function

    Public Function GetManualTemplateTypes() As List(Of ManualTemplate) Implements IFoodDataService.GetManualTemplateTypes
        Return Table(Of ManualTemplate).All()
    End Function

    Public Function GetStandardPackageTypes() As List(Of ManualTemplate) Implements IFoodDataService.GetStandardPackageTypes
        Throw Lacks("ManualTemplate standard-package flag")
    End Function

    Public Function GetFirstMonthBenefitProration(IssuanceDay As FamilyIssuanceDay) As ProrationRule Implements IFoodDataService.GetFirstMonthBenefitProration
        Throw Lacks("ProrationRule link to an issuance day")
    End Function

    Public Function GetFoodInstrumentDetails(FoodInstrumentID As Integer) As List(Of FoodInstrumentDetail) Implements IFoodDataService.GetFoodInstrumentDetails
        Return Table(Of FoodInstrumentDetail).Where(Function(d) d.FoodInstrumentID = FoodInstrumentID)
    End Function

    Public Function GetTotalFoodInstrumentsExpired(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements IFoodDataService.GetTotalFoodInstrumentsExpired
        Throw Lacks("FoodInstrument participation month")
    End Function

    Public Function GetTotalFoodInstrumentsRedeemed(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements IFoodDataService.GetTotalFoodInstrumentsRedeemed
        Throw Lacks("FoodInstrument participation month")
    End Function

    Public Function GetTotalFoodInstrumentsVoided(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements IFoodDataService.GetTotalFoodInstrumentsVoided
        Throw Lacks("FoodInstrument participation month")
    End Function

    Public Function CalculateTotalFIRedemptionPaidAmount(ParticipationMonthID As Integer, StateAgencyID As Integer) As Decimal Implements IFoodDataService.CalculateTotalFIRedemptionPaidAmount
        Throw Lacks("FoodInstrument participation month")
    End Function

    Public Function DetermineIfClinicIsInAFarmersMarketSeason(ClinicID As Integer) As FarmersMarketSeason Implements IFoodDataService.DetermineIfClinicIsInAFarmersMarketSeason
        Throw Lacks("FarmersMarketSeason dates by clinic")
    End Function

    Public Function GetFarmersMarketStateEligibilityforCurrentYear() As Object Implements IFoodDataService.GetFarmersMarketStateEligibilityforCurrentYear
        Throw Lacks("farmers' market state eligibility")
    End Function

    Public Function GetFarmersMarketFundsUsed(Clinic As Object, LocalAgencyID As Integer, StateAgencyID As Integer) As Decimal Implements IFoodDataService.GetFarmersMarketFundsUsed
        Throw Lacks("FarmersMarketFoodInstrument amounts by agency")
    End Function

    Public Function GetCurrentFoodInstrumentParticipations(FamilyID As Integer) As List(Of Participation) Implements IFoodDataService.GetCurrentFoodInstrumentParticipations
        Throw Lacks("food instrument participation by family")
    End Function

    Public Function GetCurrentFarmersMarketFoodInstrumentParticipations(FamilyID As Integer) As List(Of FarmersMarketParticipation) Implements IFoodDataService.GetCurrentFarmersMarketFoodInstrumentParticipations
        Throw Lacks("farmers' market participation by family")
    End Function

    Public Function GetFoodInstrumentVoid(FoodInstrumentID As Integer) As FoodInstrumentVoid Implements IFoodDataService.GetFoodInstrumentVoid
        Throw Lacks("FoodInstrumentVoid.FoodInstrumentID")
    End Function

    Public Function GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber As Object, EndingSerialNumber As Object, FICreationStatusID As Integer, IsOnline As Boolean?) As List(Of FoodInstrument) Implements IFoodDataService.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus
        Throw Lacks("FoodInstrument serial number and creation status")
    End Function

    Public Function SaveOrUpdateFoodInstrumentsList(FoodInstruments As List(Of FoodInstrument)) As Boolean Implements IFoodDataService.SaveOrUpdateFoodInstrumentsList
        FoodInstruments.ForEach(Sub(fi) Table(Of FoodInstrument).Save(fi))
        Return True
    End Function

    Public Function UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber As Object, EndingSerialNumber As Object) As Boolean Implements IFoodDataService.UpdateFoodInstrumentFICreationStatustoPending
        Throw Lacks("FoodInstrument creation status")
    End Function

    Public Function VoidSelectedFoodInstruments(ClinicID As Integer, FoodInstrumentIDs As List(Of Integer), VoidReason As Integer, VoidDate As Date) As Boolean Implements IFoodDataService.VoidSelectedFoodInstruments
        Throw Lacks("FoodInstrument void status")
    End Function

    Public Function VoidSelectedFarmersMarketFoodInstruments(FoodInstrumentIDs As List(Of Integer), Criteria As Integer, VoidDate As Date, PrintNew As Boolean) As Boolean Implements IFoodDataService.VoidSelectedFarmersMarketFoodInstruments
        Throw Lacks("FarmersMarketFoodInstrument void status")
    End Function

    Public Function DeterminePreviousEBTIssuanceFailures(FoodInstrumentIDs As List(Of Integer)) As List(Of Integer) Implements IFoodDataService.DeterminePreviousEBTIssuanceFailures
        Throw Lacks("EBT issuance results by food instrument")
    End Function

    Public Function SaveFoodInstrument(ServerID As Integer, FoodInstrument As FoodInstrument) As Integer Implements IFoodDataService.SaveFoodInstrument
        Return Table(Of FoodInstrument).Save(FoodInstrument)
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
        Throw Lacks("FoodSubcategory active dates")
    End Function

    Public Function IssueEBTFoodBenefits(LocationID As Integer, FamilyWicID As String, FoodInstruments As List(Of FoodInstrument), IsOffline As Boolean, RetryCount As Integer) As FoodIssuanceReturnObject Implements IFoodDataService.IssueEBTFoodBenefits
        If Not EBTAccounts.ContainsKey(If(FamilyWicID, "")) Then
            Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IsUnrecoverableFailure = True, .EBTResponses = New List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest)) From {New EBTRequestResponsePair(Of EBTAdjustBenefitsRequest) With {.Response = New EBTResponseMessage With {.ErrorCode = "NoAccount"}}}}
        End If
        FoodInstruments.ForEach(Sub(fi) Table(Of FoodInstrument).Save(fi))
        Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True}
    End Function

    ' Farmers market booklets, participations and seasons
    Public Function SaveFarmersMarketFoodInstruments(Instruments As List(Of FarmersMarketFoodInstrument)) As List(Of Integer) Implements IFoodDataService.SaveFarmersMarketFoodInstruments
        Return Instruments.Select(Function(i) Table(Of FarmersMarketFoodInstrument).Save(i)).ToList()
    End Function

    Public Function GetFarmersMarketFoodInstrumentsByFamily(FamilyID As Integer) As List(Of FarmersMarketFoodInstrument) Implements IFoodDataService.GetFarmersMarketFoodInstrumentsByFamily
        Return Table(Of FarmersMarketFoodInstrument).Where(Function(i) i.FamilyID = FamilyID)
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

    Public Function GetDelayedSignatureFoodInstrumentParticipations(FamilyID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation) Implements IFoodDataService.GetDelayedSignatureFoodInstrumentParticipations
        Return Table(Of DelayedSignatureFoodInstrumentParticipation).Where(Function(e) InstrumentOf(e) IsNot Nothing AndAlso InstrumentOf(e).FamilyID = FamilyID)
    End Function

    Public Function GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(IndividualID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation) Implements IFoodDataService.GetDelayedSignatureFoodInstrumentParticipationsByIndividualID
        Return Table(Of DelayedSignatureFoodInstrumentParticipation).Where(Function(e) e.DelayedSignatureParticipation IsNot Nothing AndAlso e.DelayedSignatureParticipation.IndividualID = IndividualID)
    End Function

    Public Function GetDelayedSignatureFoodInstrumentParticipationsByClinicID(ClinicID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation) Implements IFoodDataService.GetDelayedSignatureFoodInstrumentParticipationsByClinicID
        Return Table(Of DelayedSignatureFoodInstrumentParticipation).Where(Function(e) InstrumentOf(e) IsNot Nothing AndAlso InstrumentOf(e).ClinicID = ClinicID)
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
            AndAlso (Filter.ManufacturerID = 0 OrElse u.ManufacturerID = Filter.ManufacturerID) _
            AndAlso (Filter.PricingTierID = 0 OrElse u.FoodSubcategoryPricingTierID = Filter.PricingTierID)).OrderBy(Function(u) u.Code).ToList()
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

    Public Function GetCheckImage(SerialNumber As Integer) As Tuple(Of Byte(), Byte()) Implements IFoodDataService.GetCheckImage
        Dim folder = If(ConfigurationManager.AppSettings("CheckImageDirectory"), "")
        Dim side = Function(name As String) As Byte()
                       If Not Directory.Exists(folder) Then Return Nothing
                       Dim found = Directory.GetFiles(folder, SerialNumber & "_" & name & ".*").FirstOrDefault()
                       Return If(found Is Nothing, Nothing, File.ReadAllBytes(found))
                   End Function
        Return Tuple.Create(side("front"), side("back"))
    End Function

End Class
