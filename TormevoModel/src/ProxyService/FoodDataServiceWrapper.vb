Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the food data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FoodDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFoodDataService)
        Implements Model.IFoodDataService

        ''' <summary>
        ''' The fixed string "FoodService" is the only argument this class gives
        ''' DataServiceWrapperBase; every method below acts solely through the inherited Service, so
        ''' whatever the base builds from that string is what all of these calls reach.
        ''' </summary>
        Public Sub New()
            ' VB requires MyBase.New to be the first statement of a derived constructor, so no
            ' code in this class can run before the base has received the key.
            MyBase.New("FoodService")
        End Sub

        ''' <summary>
        ''' The ID goes out unchanged and the service's FoodCategory comes back as is; there is no
        ''' null check or conversion here, so an unknown ID yields whatever Service returns,
        ''' including Nothing or an exception.
        ''' </summary>
        Public Function GetFoodCategory(FoodCategoryID As Integer) As Model.FoodCategory Implements Model.IFoodDataService.GetFoodCategory
            Return Service.GetFoodCategory(FoodCategoryID)
        End Function

        ''' <summary>
        ''' PackageTypesOnly is handed to the service untouched; any narrowing of the UPC list by
        ''' that flag happens on the service side, since this wrapper does no filtering of its own.
        ''' </summary>
        Public Function GetUpcsBySubcategoryID(FoodSubcategoryID As Integer, PackageTypesOnly As Boolean) As List(Of Model.UPC) Implements Model.IFoodDataService.GetUpcsBySubcategoryID
            Return Service.GetUpcsBySubcategoryID(FoodSubcategoryID, PackageTypesOnly)
        End Function

        ''' <summary>
        ''' The Integer result is passed back exactly as Service produced it; this wrapper does not
        ''' copy it into Upc itself, so callers that need the value must read the return.
        ''' </summary>
        Public Function AddOrUpdateUpc(Upc As Model.UPC) As Integer Implements Model.IFoodDataService.AddOrUpdateUpc
            Return Service.AddOrUpdateUpc(Upc)
        End Function

        ''' <summary>
        ''' The lookup is keyed by subcategory rather than product ID, and the single Product
        ''' returned is whatever Service selects, with no choice or fallback added here.
        ''' </summary>
        Public Function GetProductByFoodSubCategoryID(FoodSubcategoryID As Integer) As Model.Product Implements Model.IFoodDataService.GetProductByFoodSubCategoryID
            Return Service.GetProductByFoodSubCategoryID(FoodSubcategoryID)
        End Function

        ''' <summary>
        ''' RangeFrom and RangeTo are forwarded in that order without validation, so a reversed
        ''' range (RangeFrom later than RangeTo) reaches the service exactly as given.
        ''' </summary>
        Public Function GetMostRecentFIbyFamilyID(FamilyID As Integer, RangeFrom As Date, RangeTo As Date) As Model.FoodInstrument Implements Model.IFoodDataService.GetMostRecentFIbyFamilyID
            Return Service.GetMostRecentFIbyFamilyID(FamilyID, RangeFrom, RangeTo)
        End Function

        ''' <summary>
        ''' Four separate Integers travel in the order FromMonth, FromYear, ToMonth, ToYear; nothing
        ''' here checks that months lie in 1 to 12 or that the start precedes the end, so (13, 2020,
        ''' 1, 2019) is sent unchanged.
        ''' </summary>
        Public Function GetParticipationMonthsInRange(FromMonth As Integer, FromYear As Integer, ToMonth As Integer, ToYear As Integer) As List(Of Model.ParticipationMonth) Implements Model.IFoodDataService.GetParticipationMonthsInRange
            Return Service.GetParticipationMonthsInRange(FromMonth, FromYear, ToMonth, ToYear)
        End Function

        ''' <summary>
        ''' The participation list comes straight from Service; no sorting, de-duplication or
        ''' filtering is applied before it reaches the caller.
        ''' </summary>
        Public Function GetParticipationsByIndividualID(IndividualID As Integer) As List(Of Model.Participation) Implements Model.IFoodDataService.GetParticipationsByIndividualID
            Return Service.GetParticipationsByIndividualID(IndividualID)
        End Function

        ''' <summary>
        ''' Single-template lookup by ID; GetAllManualTemplateTypes and GetManualTemplateTypes
        ''' further down return lists of the same ManualTemplate type.
        ''' </summary>
        Public Function GetManualTemplate(ID As Integer) As Model.ManualTemplate Implements Model.IFoodDataService.GetManualTemplate
            Return Service.GetManualTemplate(ID)
        End Function

        ''' <summary>
        ''' Despite the singular name it returns a list; GetFoodsByFoodClassificationID further down
        ''' takes the same kind of ID but calls a different service member, so this class gives no
        ''' guarantee the two return the same list.
        ''' </summary>
        Public Function GetFoodByFoodClassification(FoodClassificationID As Integer) As List(Of Model.Food) Implements Model.IFoodDataService.GetFoodByFoodClassification
            Return Service.GetFoodByFoodClassification(FoodClassificationID)
        End Function

        ''' <summary>
        ''' Three Integer keys sit side by side before the IsMotherOfMultiples flag, so swapping two
        ''' of them would still compile; the forwarded order must match the interface exactly.
        ''' </summary>
        Public Function GetFoodClassification(WicCategoryID As Integer, FoodAgeCategoryID As Integer, FormulaGivenAmountID As Integer, IsMotherOfMultiples As Boolean) As Model.FoodClassification Implements Model.IFoodDataService.GetFoodClassification
            Return Service.GetFoodClassification(WicCategoryID, FoodAgeCategoryID, FormulaGivenAmountID, IsMotherOfMultiples)
        End Function

        ''' <summary>
        ''' The whole request object is sent and the EBTResponseMessage returns unmodified; the
        ''' wrapper does not inspect the response, so any success or failure information inside it
        ''' is for the caller to read.
        ''' </summary>
        Public Function CreateOrUpdateEBA(Request As Model.EBTUpdateEBARequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.CreateOrUpdateEBA
            Return Service.CreateOrUpdateEBA(Request)
        End Function

        ''' <summary>
        ''' Issuance request and response pass straight through; an exception thrown by Service or
        ''' the base class is not caught here and reaches the caller.
        ''' </summary>
        Public Function IssueEBTCard(Request As Model.EBTCardIssuanceRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.IssueEBTCard
            Return Service.IssueEBTCard(Request)
        End Function

        ''' <summary>
        ''' ReplaceEBTCard and ReplaceEBTFarmersMarketCard take the same EBTCardReplacementRequest
        ''' type, so the method chosen, not the request type, selects which service operation runs.
        ''' </summary>
        Public Function ReplaceEBTCard(Request As Model.EBTCardReplacementRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.ReplaceEBTCard
            Return Service.ReplaceEBTCard(Request)
        End Function

        Public Function ReplaceEBTFarmersMarketCard(Request As Model.EBTCardReplacementRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.ReplaceEBTFarmersMarketCard
            Return Service.ReplaceEBTFarmersMarketCard(Request)
        End Function

        ''' <summary>
        ''' The unlock request is forwarded as a whole; the wrapper neither builds nor alters any
        ''' field of it.
        ''' </summary>
        Public Function UnlockEBTCardPIN(Request As Model.EBTUnlockPINRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.UnlockEBTCardPIN
            Return Service.UnlockEBTCardPIN(Request)
        End Function

        ''' <summary>
        ''' UpdateEBTCardStatus, UpdateEBTFarmersMarketCardStatus and DeactivateEBTCardLocalOnly all
        ''' accept EBTUpdateCardStatusRequest; only the called service member differs between them.
        ''' </summary>
        Public Function UpdateEBTCardStatus(Request As Model.EBTUpdateCardStatusRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.UpdateEBTCardStatus
            Return Service.UpdateEBTCardStatus(Request)
        End Function

        ''' <summary>
        ''' Same request type as UpdateEBTCardStatus above, routed to a separate service member, so
        ''' picking the wrong one of the two still compiles.
        ''' </summary>
        Public Function UpdateEBTFarmersMarketCardStatus(Request As Model.EBTUpdateCardStatusRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.UpdateEBTFarmersMarketCardStatus
            Return Service.UpdateEBTFarmersMarketCardStatus(Request)
        End Function

        ''' <summary>
        ''' Unlike the other card-status calls this returns an Integer instead of an
        ''' EBTResponseMessage; the number is passed through with no interpretation added here.
        ''' </summary>
        Public Function DeactivateEBTCardLocalOnly(Request As Model.EBTUpdateCardStatusRequest) As Integer Implements Model.IFoodDataService.DeactivateEBTCardLocalOnly
            Return Service.DeactivateEBTCardLocalOnly(Request)
        End Function

        ''' <summary>
        ''' CardIssuanceHistory is closed over CardIssuance and CardDeactivation here, while
        ''' GetFarmersMarketCardIssuances uses the farmers-market pair with the same
        ''' EBTCardIssuanceFilter type.
        ''' </summary>
        Public Function GetCardIssuances(Filter As Model.EBTCardIssuanceFilter) As Model.CardIssuanceHistory(Of Model.CardIssuance, Model.CardDeactivation) Implements Model.IFoodDataService.GetCardIssuances
            Return Service.GetCardIssuances(Filter)
        End Function

        Public Function GetFarmersMarketCardIssuances(Filter As Model.EBTCardIssuanceFilter) As Model.CardIssuanceHistory(Of Model.FarmersMarketCardIssuance, Model.FarmersMarketCardDeactivation) Implements Model.IFoodDataService.GetFarmersMarketCardIssuances
            Return Service.GetFarmersMarketCardIssuances(Filter)
        End Function

        ''' <summary>
        ''' ID, FamilyID and IndividualID are nullable and forwarded with Nothing intact alongside
        ''' FMNPAccountNumber, so any mix of unset criteria reaches the service, which decides which
        ''' ones it needs.
        ''' </summary>
        Public Function GetFarmersMarketEBANumber(ID As Integer?, FamilyID As Integer?, IndividualID As Integer?, FMNPAccountNumber As String) As List(Of Model.FarmersMarketEBANumber) Implements Model.IFoodDataService.GetFarmersMarketEBANumber
            Return Service.GetFarmersMarketEBANumber(ID, FamilyID, IndividualID, FMNPAccountNumber)
        End Function

        ''' <summary>
        ''' The service's Boolean is returned as is; a False result is not turned into an exception
        ''' or retried here.
        ''' </summary>
        Public Function SaveFarmersMarketEBANumber(EBANumber As Model.FarmersMarketEBANumber) As Boolean Implements Model.IFoodDataService.SaveFarmersMarketEBANumber
            Return Service.SaveFarmersMarketEBANumber(EBANumber)
        End Function

        ''' <summary>
        ''' Five parameters in the same order and of the same types as
        ''' IssueFMEBTFoodBenefitsByFamilyIdentifier below; only the service member called differs.
        ''' </summary>
        Public Function IssueFMEBTFoodBenefitsForFosterChild(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As Model.FarmersMarketFoodInstrument, FoodInstrumentType As Model.FoodInstrumentTypeEnum) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.IssueFMEBTFoodBenefitsForFosterChild
            Return Service.IssueFMEBTFoodBenefitsForFosterChild(ServerID, ClinicID, AccountNumber, FoodInstrument, FoodInstrumentType)
        End Function

        ''' <summary>
        ''' ServerID and ClinicID are adjacent Integers, so exchanging them would compile; they are
        ''' forwarded strictly by position.
        ''' </summary>
        Public Function IssueFMEBTFoodBenefitsByFamilyIdentifier(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As Model.FarmersMarketFoodInstrument, FoodInstrumentType As Model.FoodInstrumentTypeEnum) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.IssueFMEBTFoodBenefitsByFamilyIdentifier
            Return Service.IssueFMEBTFoodBenefitsByFamilyIdentifier(ServerID, ClinicID, AccountNumber, FoodInstrument, FoodInstrumentType)
        End Function

        ''' <summary>
        ''' Eight arguments go out positionally; IssuanceDay and LastIssuanceDay are both Date, and
        ''' NewFormula and CurrentFormula share a list type, so swapping either pair would compile
        ''' silently and must be avoided when editing this call.
        ''' </summary>
        Public Function ReplaceCurrentEBTFormulaBenefits(ServerID As Integer, FamilyID As Integer, ClinicID As Integer, IssuanceDay As Date, LastIssuanceDay As Date, NewFormula As List(Of Model.FoodIssuanceAggregation), CurrentFormula As List(Of Model.FoodIssuanceAggregation), Participations As List(Of Model.Participation)) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.ReplaceCurrentEBTFormulaBenefits
            Return Service.ReplaceCurrentEBTFormulaBenefits(ServerID, FamilyID, ClinicID, IssuanceDay, LastIssuanceDay, NewFormula, CurrentFormula, Participations)
        End Function

        ' Food-benefit and M-O operations
        Public Function SearchProducts(ProductID As Integer?, Name As String, ProductTypeIDs As List(Of Integer)) As List(Of Model.Product) Implements Model.IFoodDataService.SearchProducts
            ' ProductID is nullable and Name may be Nothing; both, with the ProductTypeIDs list,
            ' are forwarded without defaults, so an unset ID or an empty list reaches the service
            ' unchanged.
            Return Service.SearchProducts(ProductID, Name, ProductTypeIDs)
        End Function

        Public Function GetProducts(ProductTypeID As Integer) As List(Of Model.Product) Implements Model.IFoodDataService.GetProducts
            ' Filters by one product type, whereas SearchProducts accepts a list of type IDs; both
            ' simply forward to Service.
            Return Service.GetProducts(ProductTypeID)
        End Function

        Public Function GetProduct(ProductID As Integer) As Model.Product Implements Model.IFoodDataService.GetProduct
            ' Single product by key; Nothing or an exception from Service reaches the caller
            ' unchanged.
            Return Service.GetProduct(ProductID)
        End Function

        Public Function GetAllFoodCategories() As List(Of Model.FoodCategory) Implements Model.IFoodDataService.GetAllFoodCategories
            ' Takes no arguments and returns the full FoodCategory list as the service produces
            ' it.
            Return Service.GetAllFoodCategories()
        End Function

        Public Function GetAllAllowablePerClassification(FoodClassificationID As Integer) As List(Of Model.FoodCategory) Implements Model.IFoodDataService.GetAllAllowablePerClassification
            ' Returns FoodCategory records for one classification, the same element type that
            ' GetAllFoodCategories returns without a filter.
            Return Service.GetAllAllowablePerClassification(FoodClassificationID)
        End Function

        Public Function GetFoodSubcategory(FoodSubcategoryID As Integer) As Model.FoodSubcategory Implements Model.IFoodDataService.GetFoodSubcategory
            ' Lookup by FoodSubcategoryID; no caching happens in this class, so each call goes to
            ' Service again.
            Return Service.GetFoodSubcategory(FoodSubcategoryID)
        End Function

        Public Function GetAllFoodSubcategoriesAllowed(ID As Integer) As IList(Of Model.FoodSubcategory) Implements Model.IFoodDataService.GetAllFoodSubcategoriesAllowed
            ' Declared as IList rather than List, matching the interface; callers needing
            ' List-only members such as Sort or ForEach must convert the result first.
            Return Service.GetAllFoodSubcategoriesAllowed(ID)
        End Function

        Public Function GetFoodSubcategoriesActiveNow(ID As Integer) As List(Of Model.FoodSubcategory) Implements Model.IFoodDataService.GetFoodSubcategoriesActiveNow
            ' The parameter is named only ID; the wrapper gives it no meaning of its own and
            ' forwards it to the same-named service member.
            Return Service.GetFoodSubcategoriesActiveNow(ID)
        End Function

        Public Function GetFoodSubcategoryMaintenanceONLY(ID As Integer) As Model.FoodSubcategory Implements Model.IFoodDataService.GetFoodSubcategoryMaintenanceONLY
            ' Separate service member from GetFoodSubcategory, though both return one
            ' FoodSubcategory; this class adds nothing that distinguishes them.
            Return Service.GetFoodSubcategoryMaintenanceONLY(ID)
        End Function

        Public Function GetFoodSubcategories(ID As Integer) As List(Of Model.FoodSubcategory) Implements Model.IFoodDataService.GetFoodSubcategories
            ' Another subcategory list keyed by a bare ID; as with the lookups above, the result
            ' list is returned without filtering here.
            Return Service.GetFoodSubcategories(ID)
        End Function

        Public Function GetOverrideHistory(ID As Integer) As List(Of Model.FoodInstrumentOverrideWithVendor) Implements Model.IFoodDataService.GetOverrideHistory
            ' Override history comes back as FoodInstrumentOverrideWithVendor items, passed
            ' through without reshaping.
            Return Service.GetOverrideHistory(ID)
        End Function

        Public Function UpdatePrintDates(FoodInstrumentsList As List(Of Model.FoodInstrument)) As Boolean Implements Model.IFoodDataService.UpdatePrintDates
            ' The whole list goes in one call and a single Boolean comes back, so this wrapper
            ' offers no per-instrument result if only some print dates are updated.
            Return Service.UpdatePrintDates(FoodInstrumentsList)
        End Function

        Public Function GetFoodInstrumentBySerialNumber(SerialNumber As Long) As Model.FoodInstrument Implements Model.IFoodDataService.GetFoodInstrumentBySerialNumber
            ' Serial number is a Long here, whereas GetCheckImage takes an Integer and
            ' GetFIReconciliationExceptionBySerialNumber a String; converting between these forms
            ' is left to the caller.
            Return Service.GetFoodInstrumentBySerialNumber(SerialNumber)
        End Function

        Public Function GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart As Date, DateCounterEnd As Date, ClinicIDList As List(Of Integer)) As List(Of Model.FoodInstrument) Implements Model.IFoodDataService.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList
            ' DateCounterStart and DateCounterEnd are forwarded in order alongside the clinic ID
            ' list; an empty list is sent as is and its meaning is decided by the service.
            Return Service.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart, DateCounterEnd, ClinicIDList)
        End Function

        Public Function GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID As Integer) As Integer Implements Model.IFoodDataService.GetIssuedOrPreviouslyIssuedFoodInstrumentCount
            ' The count is computed by the service; the wrapper returns the Integer without
            ' adjusting it.
            Return Service.GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID)
        End Function

        Public Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As String, ToList As List(Of Model.FoodInstrument), CashValue As Integer) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.IssueEBTFoodBenefitsByMockParticipantIdentifier
            ' CashValue is an Integer forwarded as given; the wrapper does no unit or rounding
            ' conversion on it.
            Return Service.IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID, ID, FamilyIdentifier, ToList, CashValue)
        End Function

        Public Function CreateFINumberString(FoodInstruments As List(Of Model.FoodInstrument)) As String Implements Model.IFoodDataService.CreateFINumberString
            ' The string is built by the service, not locally, so any change to its format belongs
            ' there rather than in this method.
            Return Service.CreateFINumberString(FoodInstruments)
        End Function

        Public Function IssueFoodInstruments(ServerID As Integer, NewFoodInstruments As List(Of Model.FoodInstrument), StartingSerialNumber As Decimal, Offline As Boolean) As List(Of Model.FoodInstrument) Implements Model.IFoodDataService.IssueFoodInstruments
            ' StartingSerialNumber is a Decimal, the same type ReserveFoodInstrumentSerialNumbers
            ' returns, so a reserved starting number can be passed straight in; Offline is
            ' forwarded as given and the wrapper makes no connectivity decision itself.
            Return Service.IssueFoodInstruments(ServerID, NewFoodInstruments, StartingSerialNumber, Offline)
        End Function

        Public Function CalculateTotalRedemptionAmount(GetStateAgencyID As Integer, ID As Integer) As Decimal Implements Model.IFoodDataService.CalculateTotalRedemptionAmount
            ' The first parameter is named GetStateAgencyID but is an ordinary Integer value
            ' forwarded first, with ID second.
            Return Service.CalculateTotalRedemptionAmount(GetStateAgencyID, ID)
        End Function

        Public Function GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID As Integer) As Model.EBTRedemptionTransaction Implements Model.IFoodDataService.GetEBTRedemptionTransactionByID
            ' Lookup of one redemption transaction by its ID; GetEBTRedemptionTransactionDetails
            ' further down takes the same kind of ID but returns a tuple.
            Return Service.GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID)
        End Function

        Public Function GetAllEBTTransactionDetailsForClinicView(StartDate As Date, EndDate As Date, ID As Integer) As List(Of Model.JournalTransactionHistory) Implements Model.IFoodDataService.GetAllEBTTransactionDetailsForClinicView
            ' StartDate, EndDate and ID are sent in that order; the result type is shared with
            ' GetAllEBTTransactionDetailsForVendorView.
            Return Service.GetAllEBTTransactionDetailsForClinicView(StartDate, EndDate, ID)
        End Function

        Public Function GetAllEBTTransactionDetailsForVendorView(Filter As Model.EBTTransactionByVendorSearchCriteria) As List(Of Model.JournalTransactionHistory) Implements Model.IFoodDataService.GetAllEBTTransactionDetailsForVendorView
            ' The details call and the count call below take the same
            ' EBTTransactionByVendorSearchCriteria; they are two separate service calls, and this
            ' class does nothing to tie their results together.
            Return Service.GetAllEBTTransactionDetailsForVendorView(Filter)
        End Function

        Public Function GetAllEBTTransactionCountForVendorView(Filter As Model.EBTTransactionByVendorSearchCriteria) As Integer Implements Model.IFoodDataService.GetAllEBTTransactionCountForVendorView
            ' Returns only the count for the filter; the list itself needs the separate details
            ' call above.
            Return Service.GetAllEBTTransactionCountForVendorView(Filter)
        End Function

        Public Function GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID As Integer) As Model.EBTRedemptionTransactionDetail Implements Model.IFoodDataService.GetEBTRedemptionTransactionDetail
            ' Detail record by its own ID, distinct from the transaction ID used by
            ' GetEBTRedemptionTransactionByID.
            Return Service.GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID)
        End Function

        Public Function GetMaximumFoodQuantityBySubCategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Integer Implements Model.IFoodDataService.GetMaximumFoodQuantityBySubCategory
            ' Two adjacent Integer parameters, classification then subcategory, so their order
            ' must match the interface; the maximum is returned as computed by the service.
            Return Service.GetMaximumFoodQuantityBySubCategory(FoodClassificationID, FoodSubcategoryID)
        End Function

        Public Function UpdateFoodListByFoodCategory(FoodClassificationID As Integer, ID As Integer, MaximumQuantity As Integer, Quantity As Integer) As Boolean Implements Model.IFoodDataService.UpdateFoodListByFoodCategory
            ' Four Integers travel by position; (7, 3, 2, 4) sends MaximumQuantity 2 and Quantity
            ' 4 exactly as given, with no check here that Quantity stays within the maximum.
            Return Service.UpdateFoodListByFoodCategory(FoodClassificationID, ID, MaximumQuantity, Quantity)
        End Function

        Public Function GetFoodsByFoodClassificationIDMaintenanceONLY(ID As Integer) As List(Of Model.Food) Implements Model.IFoodDataService.GetFoodsByFoodClassificationIDMaintenanceONLY
            ' Bare ID parameter forwarded to a service member distinct from
            ' GetFoodsByFoodClassificationID; this class makes no link between the two.
            Return Service.GetFoodsByFoodClassificationIDMaintenanceONLY(ID)
        End Function

        Public Function GetFoodsForAllSubcategories() As List(Of Model.Food) Implements Model.IFoodDataService.GetFoodsForAllSubcategories
            ' No arguments; the full Food list is returned as the service builds it.
            Return Service.GetFoodsForAllSubcategories()
        End Function

        Public Function GetFoodsByFoodClassificationID(FoodClassificationID As Integer) As List(Of Model.Food) Implements Model.IFoodDataService.GetFoodsByFoodClassificationID
            ' Classification-keyed Food list; compare GetFoodByFoodClassification near the top,
            ' which calls a different service member.
            Return Service.GetFoodsByFoodClassificationID(FoodClassificationID)
        End Function

        Public Function GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID As Integer, FoodCategoryID As Integer, MedicallyPrescribedSubcatIDs As List(Of Integer)) As List(Of Model.FoodSubcategory) Implements Model.IFoodDataService.GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory
            ' MedicallyPrescribedSubcatIDs is forwarded with the two IDs; an empty or Nothing list
            ' is not replaced by a default here.
            Return Service.GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID, FoodCategoryID, MedicallyPrescribedSubcatIDs)
        End Function

        Public Function GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Model.Food Implements Model.IFoodDataService.GetFoodByFoodClassificationAndFoodSubcategory
            ' Returns a single Food for the classification and subcategory pair; Nothing from the
            ' service passes straight to the caller.
            Return Service.GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID, FoodSubcategoryID)
        End Function

        Public Function GetFoodsBySubcategoryMaintenanceONLY(ID As Integer) As List(Of Model.Food) Implements Model.IFoodDataService.GetFoodsBySubcategoryMaintenanceONLY
            ' Bare ID, forwarded unchanged; the result list is not filtered here.
            Return Service.GetFoodsBySubcategoryMaintenanceONLY(ID)
        End Function

        Public Function GetDefaultFoodPrescription(FoodClassificationID As Integer) As List(Of Model.Food) Implements Model.IFoodDataService.GetDefaultFoodPrescription
            ' Default prescription is supplied by the service as a Food list for the given
            ' classification.
            Return Service.GetDefaultFoodPrescription(FoodClassificationID)
        End Function

        Public Function GetAllAllowableFood(FoodClassificationID As Integer) As List(Of Model.Food) Implements Model.IFoodDataService.GetAllAllowableFood
            ' Same parameter and return type as GetDefaultFoodPrescription, but a separate service
            ' member, so the two lists may differ.
            Return Service.GetAllAllowableFood(FoodClassificationID)
        End Function

        Public Function GetIssuedFormulaFromInventoryOrWarehouse(ClinicID As Integer, LocalAgencyID As Integer, StateAgencyID As Integer, FamilyWICID As String, StartDate As Date, EndDate As Date, IsIncludeFormulaWareHouse As Boolean) As List(Of Model.FormulaIssued) Implements Model.IFoodDataService.GetIssuedFormulaFromInventoryOrWarehouse
            ' Seven arguments, three Integer IDs and two Dates among them, go out positionally;
            ' IsIncludeFormulaWareHouse is sent last as given.
            Return Service.GetIssuedFormulaFromInventoryOrWarehouse(ClinicID, LocalAgencyID, StateAgencyID, FamilyWICID, StartDate, EndDate, IsIncludeFormulaWareHouse)
        End Function

        Public Function GetAllManualTemplateTypes() As List(Of Model.ManualTemplate) Implements Model.IFoodDataService.GetAllManualTemplateTypes
            ' GetAllManualTemplateTypes and GetManualTemplateTypes are distinct service members
            ' with the same return type; this class adds no difference between them, so any
            ' difference comes from the service.
            Return Service.GetAllManualTemplateTypes()
        End Function

        Public Function GetEligibleFoodInstrumentIssuanceMembers(Family As Model.Family) As List(Of Model.FoodInstrumentIssuance) Implements Model.IFoodDataService.GetEligibleFoodInstrumentIssuanceMembers
            ' Both eligibility calls take a whole Family object and hand it over without change;
            ' only the service member differs.
            Return Service.GetEligibleFoodInstrumentIssuanceMembers(Family)
        End Function

        Public Function GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(Family As Model.Family) As List(Of Model.FoodInstrumentIssuance) Implements Model.IFoodDataService.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers
            ' Farmers-market counterpart of the call above, returning the same
            ' FoodInstrumentIssuance element type.
            Return Service.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(Family)
        End Function

        Public Function GetFamilyIssuanceDays(FamilyID As Integer) As List(Of Model.FamilyIssuanceDay) Implements Model.IFoodDataService.GetFamilyIssuanceDays
            ' Issuance days for one family are returned as the service lists them, with no
            ' ordering imposed here.
            Return Service.GetFamilyIssuanceDays(FamilyID)
        End Function

        Public Function GetAllDelayedSignatureFoodInstruments() As List(Of Model.FoodInstrument) Implements Model.IFoodDataService.GetAllDelayedSignatureFoodInstruments
            ' Takes no filter, so the entire delayed-signature instrument list comes back in one
            ' call.
            Return Service.GetAllDelayedSignatureFoodInstruments()
        End Function

        Public Function GetAllDelayedSignatureFarmersMarketFoodInstruments() As List(Of Model.FarmersMarketFoodInstrument) Implements Model.IFoodDataService.GetAllDelayedSignatureFarmersMarketFoodInstruments
            ' Farmers-market counterpart of the call above, with its own instrument type.
            Return Service.GetAllDelayedSignatureFarmersMarketFoodInstruments()
        End Function

        Public Function GetManualTemplateTypes() As List(Of Model.ManualTemplate) Implements Model.IFoodDataService.GetManualTemplateTypes
            Return Service.GetManualTemplateTypes()
        End Function

        Public Function GetStandardPackageTypes() As List(Of Model.ManualTemplate) Implements Model.IFoodDataService.GetStandardPackageTypes
            ' Standard package types come back as ManualTemplate items, the same type as the
            ' template lists above.
            Return Service.GetStandardPackageTypes()
        End Function

        Public Function GetFirstMonthBenefitProration(IssuanceDay As Integer) As Model.ProrationRule Implements Model.IFoodDataService.GetFirstMonthBenefitProration
            ' IssuanceDay here is an Integer, unlike the Date-typed IssuanceDay of
            ' ReplaceCurrentEBTFormulaBenefits; it is forwarded without range checking, so 0 or 32
            ' reaches the service as is.
            Return Service.GetFirstMonthBenefitProration(IssuanceDay)
        End Function

        Public Function GetFoodInstrumentDetails(FoodInstrumentID As Integer) As List(Of Model.FoodInstrumentDetail) Implements Model.IFoodDataService.GetFoodInstrumentDetails
            ' Details of one instrument are returned as a list, in whatever order the service
            ' produces.
            Return Service.GetFoodInstrumentDetails(FoodInstrumentID)
        End Function

        Public Function GetTotalFoodInstrumentsExpired(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements Model.IFoodDataService.GetTotalFoodInstrumentsExpired
            ' This total, the two below and CalculateTotalFIRedemptionPaidAmount share the
            ' (ParticipationMonthID, StateAgencyID) pair; each is a separate call to Service, so a
            ' summary built from all four makes four calls.
            Return Service.GetTotalFoodInstrumentsExpired(ParticipationMonthID, StateAgencyID)
        End Function

        Public Function GetTotalFoodInstrumentsRedeemed(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements Model.IFoodDataService.GetTotalFoodInstrumentsRedeemed
            Return Service.GetTotalFoodInstrumentsRedeemed(ParticipationMonthID, StateAgencyID)
        End Function

        Public Function GetTotalFoodInstrumentsVoided(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer Implements Model.IFoodDataService.GetTotalFoodInstrumentsVoided
            Return Service.GetTotalFoodInstrumentsVoided(ParticipationMonthID, StateAgencyID)
        End Function

        Public Function CalculateTotalFIRedemptionPaidAmount(ParticipationMonthID As Integer, StateAgencyID As Integer) As Decimal Implements Model.IFoodDataService.CalculateTotalFIRedemptionPaidAmount
            ' Returns a Decimal amount straight from the service, with no rounding applied here.
            Return Service.CalculateTotalFIRedemptionPaidAmount(ParticipationMonthID, StateAgencyID)
        End Function

        Public Function DetermineIfClinicIsInAFarmersMarketSeason(ClinicID As Integer) As Model.FarmersMarketSeason Implements Model.IFoodDataService.DetermineIfClinicIsInAFarmersMarketSeason
            ' Returns a FarmersMarketSeason object rather than a Boolean; Nothing from the service
            ' is passed through, so callers decide how to treat it.
            Return Service.DetermineIfClinicIsInAFarmersMarketSeason(ClinicID)
        End Function

        Public Function GetFarmersMarketStateEligibilityforCurrentYear() As Model.FarmersMarketStateEligibility Implements Model.IFoodDataService.GetFarmersMarketStateEligibilityforCurrentYear
            ' No arguments; any choice of which year counts as current is left to the service.
            Return Service.GetFarmersMarketStateEligibilityforCurrentYear()
        End Function

        Public Function GetFarmersMarketFundsUsed(Clinic As Integer, LocalAgencyID As Integer, StateAgencyID As Integer) As Decimal Implements Model.IFoodDataService.GetFarmersMarketFundsUsed
            ' The clinic parameter is named Clinic, not ClinicID, but is an Integer forwarded
            ' first, ahead of the two agency IDs.
            Return Service.GetFarmersMarketFundsUsed(Clinic, LocalAgencyID, StateAgencyID)
        End Function

        Public Function GetCurrentFoodInstrumentParticipations(FamilyID As Integer) As List(Of Model.Participation) Implements Model.IFoodDataService.GetCurrentFoodInstrumentParticipations
            ' Current participations for the family are returned as is.
            Return Service.GetCurrentFoodInstrumentParticipations(FamilyID)
        End Function

        Public Function GetCurrentFarmersMarketFoodInstrumentParticipations(FamilyID As Integer) As List(Of Model.FarmersMarketParticipation) Implements Model.IFoodDataService.GetCurrentFarmersMarketFoodInstrumentParticipations
            ' Farmers-market counterpart of the call above, returning FarmersMarketParticipation
            ' items.
            Return Service.GetCurrentFarmersMarketFoodInstrumentParticipations(FamilyID)
        End Function

        Public Function GetFoodInstrumentVoid(FoodInstrumentID As Integer) As Model.FoodInstrumentVoid Implements Model.IFoodDataService.GetFoodInstrumentVoid
            ' The void record for one instrument; Nothing from the service is returned unchanged.
            Return Service.GetFoodInstrumentVoid(FoodInstrumentID)
        End Function

        Public Function GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber As Long, EndingSerialNumber As Long, FICreationStatusID As Integer, IsOnline As Boolean?) As List(Of Model.FoodInstrument) Implements Model.IFoodDataService.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus
            ' IsOnline is a nullable Boolean; Nothing is forwarded as Nothing rather than being
            ' defaulted to True or False here.
            Return Service.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber, EndingSerialNumber, FICreationStatusID, IsOnline)
        End Function

        Public Function SaveOrUpdateFoodInstrumentsList(FoodInstruments As List(Of Model.FoodInstrument)) As Boolean Implements Model.IFoodDataService.SaveOrUpdateFoodInstrumentsList
            ' The list is sent whole and one Boolean comes back, with no per-item outcome exposed
            ' by this wrapper.
            Return Service.SaveOrUpdateFoodInstrumentsList(FoodInstruments)
        End Function

        Public Function UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber As Long, EndingSerialNumber As Long) As Boolean Implements Model.IFoodDataService.UpdateFoodInstrumentFICreationStatustoPending
            ' Takes the same start/end Long pair as the range lookup above; this wrapper does not
            ' require StartingSerialNumber to be less than or equal to EndingSerialNumber.
            Return Service.UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber, EndingSerialNumber)
        End Function

        Public Function GetFoodInstrumentsByFamily(FamilyID As Integer, IncludeVoided As Boolean) As List(Of Model.FoodInstrument) Implements Model.IFoodDataService.GetFoodInstrumentsByFamily
            ' IncludeVoided is forwarded as given; any exclusion of voided instruments happens on
            ' the service side.
            Return Service.GetFoodInstrumentsByFamily(FamilyID, IncludeVoided)
        End Function

        Public Function VoidSelectedFoodInstruments(ClinicID As Integer, FoodInstrumentIDs As List(Of Integer), VoidReason As Integer, VoidDate As Date) As Boolean Implements Model.IFoodDataService.VoidSelectedFoodInstruments
            ' VoidReason is an Integer forwarded as given, and VoidDate is chosen by the caller
            ' rather than defaulted to the current date here.
            Return Service.VoidSelectedFoodInstruments(ClinicID, FoodInstrumentIDs, VoidReason, VoidDate)
        End Function

        Public Function VoidSelectedFarmersMarketFoodInstruments(FoodInstrumentIDs As List(Of Integer), Criteria As Integer, VoidDate As Date, PrintNew As Boolean) As Boolean Implements Model.IFoodDataService.VoidSelectedFarmersMarketFoodInstruments
            ' Parameter order differs from VoidSelectedFoodInstruments: there is no ClinicID, the
            ' Integer is named Criteria, and a PrintNew flag comes last.
            Return Service.VoidSelectedFarmersMarketFoodInstruments(FoodInstrumentIDs, Criteria, VoidDate, PrintNew)
        End Function

        Public Function DeterminePreviousEBTIssuanceFailures(FoodInstrumentIDs As List(Of Integer)) As List(Of Integer) Implements Model.IFoodDataService.DeterminePreviousEBTIssuanceFailures
            ' Returns a list of Integers computed by the service from the given instrument IDs; an
            ' empty input list is forwarded unchanged.
            Return Service.DeterminePreviousEBTIssuanceFailures(FoodInstrumentIDs)
        End Function

        Public Function SaveFoodInstrument(ServerID As Integer, FoodInstrument As Model.FoodInstrument) As Integer Implements Model.IFoodDataService.SaveFoodInstrument
            ' ServerID comes first, then the instrument; the Integer returned is the service's
            ' result, passed through without change.
            Return Service.SaveFoodInstrument(ServerID, FoodInstrument)
        End Function

        Public Function SaveFoodSubcategory(FoodSubcategory As Model.FoodSubcategory) As Integer Implements Model.IFoodDataService.SaveFoodSubcategory
            ' Saves one subcategory and returns the service's Integer unchanged.
            Return Service.SaveFoodSubcategory(FoodSubcategory)
        End Function

        Public Function SearchFoodSubcategoriesByName(CategoryDescription As String, SubCategoryDescription As String) As List(Of Model.FoodSubcategory) Implements Model.IFoodDataService.SearchFoodSubcategoriesByName
            ' Both description strings are forwarded as given, so Nothing or an empty string
            ' reaches the service without substitution.
            Return Service.SearchFoodSubcategoriesByName(CategoryDescription, SubCategoryDescription)
        End Function

        Public Function GetActiveFoodSubcategories(FoodCategoryID As Integer, AsOfDate As Date) As List(Of Model.FoodSubcategory) Implements Model.IFoodDataService.GetActiveFoodSubcategories
            ' AsOfDate is forwarded as supplied, so the caller chooses the reference date; the
            ' wrapper does not substitute the current date.
            Return Service.GetActiveFoodSubcategories(FoodCategoryID, AsOfDate)
        End Function

        Public Function IssueEBTFoodBenefits(LocationID As Integer, FamilyWicID As String, FoodInstruments As List(Of Model.FoodInstrument), IsOffline As Boolean, RetryCount As Integer) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.IssueEBTFoodBenefits
            ' RetryCount is only forwarded; the wrapper makes a single call to Service and never
            ' repeats it, whatever the count.
            Return Service.IssueEBTFoodBenefits(LocationID, FamilyWicID, FoodInstruments, IsOffline, RetryCount)
        End Function

        ' Farmers market booklets, participations and seasons
        Public Function SaveFarmersMarketFoodInstruments(Instruments As List(Of Model.FarmersMarketFoodInstrument)) As List(Of Integer) Implements Model.IFoodDataService.SaveFarmersMarketFoodInstruments
            ' Returns a list of Integers from the service for the saved instruments; the wrapper
            ' does not match them back to the input items.
            Return Service.SaveFarmersMarketFoodInstruments(Instruments)
        End Function

        Public Function GetFarmersMarketFoodInstrumentsByFamily(FamilyID As Integer) As List(Of Model.FarmersMarketFoodInstrument) Implements Model.IFoodDataService.GetFarmersMarketFoodInstrumentsByFamily
            ' Farmers-market instruments for one family, returned as the service lists them.
            Return Service.GetFarmersMarketFoodInstrumentsByFamily(FamilyID)
        End Function

        Public Sub DeleteFarmersMarketFoodInstruments(IDs As List(Of Integer)) Implements Model.IFoodDataService.DeleteFarmersMarketFoodInstruments
            ' A Sub: nothing is returned, so a failure on the service side reaches the caller only
            ' if it surfaces as an exception.
            Service.DeleteFarmersMarketFoodInstruments(IDs)
        End Sub

        Public Sub SaveFarmersMarketParticipations(Participations As List(Of Model.FarmersMarketParticipation)) Implements Model.IFoodDataService.SaveFarmersMarketParticipations
            ' Also a Sub with no result, so the caller has no return value to check after saving.
            Service.SaveFarmersMarketParticipations(Participations)
        End Sub

        Public Function GetAllFarmersMarketSeasons() As List(Of Model.FarmersMarketSeason) Implements Model.IFoodDataService.GetAllFarmersMarketSeasons
            ' No filter; every season the service returns is passed to the caller.
            Return Service.GetAllFarmersMarketSeasons()
        End Function

        Public Function GetEBTActivityHistory(FamilyID As Integer?, IndividualID As Integer?) As List(Of Model.EBTActivityHistory) Implements Model.IFoodDataService.GetEBTActivityHistory
            ' Either ID may be Nothing; both are forwarded as nullable values without a default.
            Return Service.GetEBTActivityHistory(FamilyID, IndividualID)
        End Function

        Public Function ReprocessEBTFailure(FailureLogID As Integer, MessageTypeID As Integer) As String Implements Model.IFoodDataService.ReprocessEBTFailure
            ' FailureLogID and MessageTypeID are adjacent Integers sent by position; the String
            ' result is returned directly with no parsing here.
            Return Service.ReprocessEBTFailure(FailureLogID, MessageTypeID)
        End Function

        Public Function SaveAlternateUnitOfMeasure(UnitOfMeasure As Model.AlternateUnitOfMeasure) As Integer Implements Model.IFoodDataService.SaveAlternateUnitOfMeasure
            ' Saves one unit of measure and returns the service's Integer unchanged.
            Return Service.SaveAlternateUnitOfMeasure(UnitOfMeasure)
        End Function

        Public Function GetFoodClassificationByID(ID As Integer) As Model.FoodClassification Implements Model.IFoodDataService.GetFoodClassificationByID
            ' Classification by its ID; compare GetFoodClassification above, which looks one up by
            ' four attributes instead.
            Return Service.GetFoodClassificationByID(ID)
        End Function

        Public Function GetAllFoodClassifications() As List(Of Model.FoodClassification) Implements Model.IFoodDataService.GetAllFoodClassifications
            Return Service.GetAllFoodClassifications()
        End Function

        Public Function GetDelayedSignatureFoodInstrumentParticipations(FamilyID As Integer) As List(Of Model.DelayedSignatureFoodInstrumentParticipation) Implements Model.IFoodDataService.GetDelayedSignatureFoodInstrumentParticipations
            ' Three variants select delayed-signature participations by family, individual or
            ' clinic ID; each maps to its own service member.
            Return Service.GetDelayedSignatureFoodInstrumentParticipations(FamilyID)
        End Function

        Public Function GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(IndividualID As Integer) As List(Of Model.DelayedSignatureFoodInstrumentParticipation) Implements Model.IFoodDataService.GetDelayedSignatureFoodInstrumentParticipationsByIndividualID
            Return Service.GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(IndividualID)
        End Function

        Public Function GetDelayedSignatureFoodInstrumentParticipationsByClinicID(ClinicID As Integer) As List(Of Model.DelayedSignatureFoodInstrumentParticipation) Implements Model.IFoodDataService.GetDelayedSignatureFoodInstrumentParticipationsByClinicID
            Return Service.GetDelayedSignatureFoodInstrumentParticipationsByClinicID(ClinicID)
        End Function


        ''' <summary>
        ''' One UPC by its ID; Nothing from the service is returned as is.
        ''' </summary>
        Public Function GetUpc(UPCID As Integer) As Model.UPC Implements Model.IFoodDataService.GetUpc
            Return Service.GetUpc(UPCID)
        End Function

        Public Function UPCPLUExist(Code As String) As Boolean Implements Model.IFoodDataService.UPCPLUExist
            ' The code is a String sent unchanged, so any trimming or padding is up to the caller
            ' or the service.
            Return Service.UPCPLUExist(Code)
        End Function

        Public Function FindUpcs(Filter As Model.UpcSearchFilter) As List(Of Model.UPC) Implements Model.IFoodDataService.FindUpcs
            ' The whole UpcSearchFilter is forwarded; the wrapper reads none of its fields.
            Return Service.FindUpcs(Filter)
        End Function

        Public Function UPCExistsInPriceSurvey(UPCID As Integer) As Boolean Implements Model.IFoodDataService.UPCExistsInPriceSurvey
            ' Returns the service's Boolean for one UPC ID with no caching, so repeated calls each
            ' reach Service.
            Return Service.UPCExistsInPriceSurvey(UPCID)
        End Function

        Public Function GetUpcAuthorizations(UPCID As Integer) As List(Of Model.UpcAuthorization) Implements Model.IFoodDataService.GetUpcAuthorizations
            Return Service.GetUpcAuthorizations(UPCID)
        End Function

        Public Function AddOrUpdateUpcAuthorization(Authorization As Model.UpcAuthorization) As Integer Implements Model.IFoodDataService.AddOrUpdateUpcAuthorization
            ' Like AddOrUpdateUpc, returns the service's Integer and leaves the passed object as
            ' the service left it.
            Return Service.AddOrUpdateUpcAuthorization(Authorization)
        End Function

        Public Function GetFoodSubcategoryPricingTier(ID As Integer) As Model.FoodSubcategoryPricingTier Implements Model.IFoodDataService.GetFoodSubcategoryPricingTier
            Return Service.GetFoodSubcategoryPricingTier(ID)
        End Function

        Public Function GetAllUpcNutritionAssessmentQuestions() As List(Of Model.UpcNutritionAssessmentQuestion) Implements Model.IFoodDataService.GetAllUpcNutritionAssessmentQuestions
            ' No arguments; the full question list comes back as is.
            Return Service.GetAllUpcNutritionAssessmentQuestions()
        End Function

        Public Function AddOrUpdateUpcNutritionAssessmentQuestion(Question As Model.UpcNutritionAssessmentQuestion) As Integer Implements Model.IFoodDataService.AddOrUpdateUpcNutritionAssessmentQuestion
            ' Question and answer saves below follow the same pattern: one object in, the
            ' service's Integer out.
            Return Service.AddOrUpdateUpcNutritionAssessmentQuestion(Question)
        End Function

        Public Function GetUpcNutritionAssessmentAnswers(UPCID As Integer) As List(Of Model.UpcNutritionAssessmentAnswer) Implements Model.IFoodDataService.GetUpcNutritionAssessmentAnswers
            Return Service.GetUpcNutritionAssessmentAnswers(UPCID)
        End Function

        Public Function AddOrUpdateUpcNutritionAssessmentAnswer(Answer As Model.UpcNutritionAssessmentAnswer) As Integer Implements Model.IFoodDataService.AddOrUpdateUpcNutritionAssessmentAnswer
            Return Service.AddOrUpdateUpcNutritionAssessmentAnswer(Answer)
        End Function

        Public Function GetPricingTiersBySubcatID(FoodSubcategoryID As Integer) As List(Of Model.FoodSubcategoryPricingTier) Implements Model.IFoodDataService.GetPricingTiersBySubcatID
            ' Tiers for one subcategory; GetAllPricingTiers below returns tiers across
            ' subcategories.
            Return Service.GetPricingTiersBySubcatID(FoodSubcategoryID)
        End Function

        Public Function GetAllPricingTiers(IncludeDefaults As Boolean) As List(Of Model.FoodSubcategoryPricingTier) Implements Model.IFoodDataService.GetAllPricingTiers
            ' IncludeDefaults is forwarded as given; the wrapper does not merge or drop tiers
            ' itself.
            Return Service.GetAllPricingTiers(IncludeDefaults)
        End Function

        Public Function SavePricingTiers(Tiers As List(Of Model.FoodSubcategoryPricingTier)) As Boolean Implements Model.IFoodDataService.SavePricingTiers
            ' The tier list is saved in one call and one Boolean comes back, with no per-tier
            ' result.
            Return Service.SavePricingTiers(Tiers)
        End Function

        Public Function DeletePricingTier(ID As Integer) As Boolean Implements Model.IFoodDataService.DeletePricingTier
            Return Service.DeletePricingTier(ID)
        End Function

        Public Function GetFoodInstrumentRejectionsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of Model.FoodInstrumentRejection) Implements Model.IFoodDataService.GetFoodInstrumentRejectionsByFoodInstrumentID
            ' Rejections for one instrument are returned as a list, passed through unchanged.
            Return Service.GetFoodInstrumentRejectionsByFoodInstrumentID(FoodInstrumentID)
        End Function

        Public Function GetFoodInstrumentReconciliationExceptionbyId(ID As Integer) As Model.FoodInstrumentReconciliationException Implements Model.IFoodDataService.GetFoodInstrumentReconciliationExceptionbyId
            Return Service.GetFoodInstrumentReconciliationExceptionbyId(ID)
        End Function

        Public Function GetFIReconciliationExceptionBySerialNumber(SerialNumber As String) As List(Of Model.FoodInstrumentReconciliationException) Implements Model.IFoodDataService.GetFIReconciliationExceptionBySerialNumber
            ' SerialNumber is a String here, so a Long serial from GetFoodInstrumentBySerialNumber
            ' must be converted by the caller before this call.
            Return Service.GetFIReconciliationExceptionBySerialNumber(SerialNumber)
        End Function

        Public Function GetFIReconciliationExceptionByExceptionDate(StartDate As Date, EndDate As Date) As List(Of Model.FoodInstrumentReconciliationException) Implements Model.IFoodDataService.GetFIReconciliationExceptionByExceptionDate
            ' StartDate and EndDate are forwarded in order without checking that the start comes
            ' first.
            Return Service.GetFIReconciliationExceptionByExceptionDate(StartDate, EndDate)
        End Function

        Public Function GetEBTVoidbyId(ID As Integer) As Model.EBTVoid Implements Model.IFoodDataService.GetEBTVoidbyId
            Return Service.GetEBTVoidbyId(ID)
        End Function

        Public Function GetFarmersMarketStateEligibility(FiscalYearID As Integer, StateAgencyID As Integer) As Model.FarmersMarketStateEligibility Implements Model.IFoodDataService.GetFarmersMarketStateEligibility
            ' FiscalYearID and StateAgencyID are adjacent Integers sent by position;
            ' GetFarmersMarketStateEligibilityforCurrentYear above takes neither.
            Return Service.GetFarmersMarketStateEligibility(FiscalYearID, StateAgencyID)
        End Function

        Public Function GetFoodLastUseDateForFamily(FamilyID As Integer) As Date? Implements Model.IFoodDataService.GetFoodLastUseDateForFamily
            ' The result is a nullable Date; Nothing from the service is returned as Nothing, so
            ' callers must test HasValue before reading Value.
            Return Service.GetFoodLastUseDateForFamily(FamilyID)
        End Function

        Public Sub SaveAlternatingQuantityDefinition(FoodClassificationID As Integer, Quantities As List(Of Model.FoodAlternatingQuantity)) Implements Model.IFoodDataService.SaveAlternatingQuantityDefinition
            ' Sub with no return value; the classification ID and the quantity list are forwarded
            ' together in one call.
            Service.SaveAlternatingQuantityDefinition(FoodClassificationID, Quantities)
        End Sub

        Public Function GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID As Integer) As List(Of Model.FoodAlternatingQuantity) Implements Model.IFoodDataService.GetAlternatingQuantitiesByFoodClassificationID
            Return Service.GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID)
        End Function

        Public Function GetCheckImage(SerialNumber As Integer) As Tuple(Of Byte(), Byte()) Implements Model.IFoodDataService.GetCheckImage
            ' Two byte arrays come back as Item1 and Item2 of a Tuple; the wrapper neither reads
            ' nor checks them, so either may be Nothing or empty as the service returns it.
            Return Service.GetCheckImage(SerialNumber)
        End Function

        Public Function GetFormulaInventoryFoodInstrumentIDsWithSignaturePending(ClinicID As Integer, CAPWarehouse As Boolean) As List(Of Integer) Implements Model.IFoodDataService.GetFormulaInventoryFoodInstrumentIDsWithSignaturePending
            ' CAPWarehouse is a Boolean forwarded as given alongside the clinic ID.
            Return Service.GetFormulaInventoryFoodInstrumentIDsWithSignaturePending(ClinicID, CAPWarehouse)
        End Function

        Public Function ReplaceFoodInstrumentDetails(FoodInstrumentID As Integer, OriginalDetails As List(Of Model.FoodInstrumentDetail), NewDetails As List(Of Model.FoodInstrumentDetail)) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.ReplaceFoodInstrumentDetails
            ' OriginalDetails and NewDetails share a type and sit next to each other, so swapping
            ' them compiles; the wrapper does not compare the two lists.
            Return Service.ReplaceFoodInstrumentDetails(FoodInstrumentID, OriginalDetails, NewDetails)
        End Function

        Public Function GetIndividualIDsWithPendingDelayedSignatureParticipations(IndividualIDs As List(Of Integer)) As List(Of Integer) Implements Model.IFoodDataService.GetIndividualIDsWithPendingDelayedSignatureParticipations
            ' Returns a list of Integers derived by the service from the given IDs; an empty input
            ' list is sent unchanged.
            Return Service.GetIndividualIDsWithPendingDelayedSignatureParticipations(IndividualIDs)
        End Function

        Public Function GetFoodPrescriptionsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of Model.FoodPrescription) Implements Model.IFoodDataService.GetFoodPrescriptionsByIndividualIDs
            Return Service.GetFoodPrescriptionsByIndividualIDs(IndividualIDs)
        End Function

        Public Function SaveFoodPrescription(Prescription As Model.FoodPrescription) As Integer Implements Model.IFoodDataService.SaveFoodPrescription
            ' Saves one prescription and returns the service's Integer unchanged.
            Return Service.SaveFoodPrescription(Prescription)
        End Function

        Public Function SaveFoodDistributionRuleMaximumQuantityPerFI(Rule As Model.FoodDistributionRuleMaximumQuantityPerFI) As Integer Implements Model.IFoodDataService.SaveFoodDistributionRuleMaximumQuantityPerFI
            Return Service.SaveFoodDistributionRuleMaximumQuantityPerFI(Rule)
        End Function

        Public Function SaveMaximumQuantityPerFI(Maximum As Model.Lookup.MaximumQuantityPerFI) As Integer Implements Model.IFoodDataService.SaveMaximumQuantityPerFI
            ' Takes a Model.Lookup type, unlike SaveFoodDistributionRuleMaximumQuantityPerFI
            ' above, which takes a rule object; the two are distinct service calls.
            Return Service.SaveMaximumQuantityPerFI(Maximum)
        End Function

        Public Function GetFoodPurchaseSizes(FoodSubcategoryID As Integer) As List(Of Model.FoodPurchaseSize) Implements Model.IFoodDataService.GetFoodPurchaseSizes
            ' Purchase sizes for one subcategory; the save and delete calls below act on single
            ' records.
            Return Service.GetFoodPurchaseSizes(FoodSubcategoryID)
        End Function

        Public Function SaveFoodPurchaseSize(PurchaseSize As Model.FoodPurchaseSize) As Integer Implements Model.IFoodDataService.SaveFoodPurchaseSize
            Return Service.SaveFoodPurchaseSize(PurchaseSize)
        End Function

        Public Function DeleteFoodPurchaseSize(ID As Integer) As Boolean Implements Model.IFoodDataService.DeleteFoodPurchaseSize
            ' Delete returns the service's Boolean; a False result is not raised as an error here.
            Return Service.DeleteFoodPurchaseSize(ID)
        End Function

        Public Function GetFoodSubcategoryAuthorizations(FoodCategoryID As Integer, FoodSubcategoryID As Integer) As List(Of Model.FoodSubcategoryAuthorization) Implements Model.IFoodDataService.GetFoodSubcategoryAuthorizations
            ' FoodCategoryID and FoodSubcategoryID are adjacent Integers sent by position.
            Return Service.GetFoodSubcategoryAuthorizations(FoodCategoryID, FoodSubcategoryID)
        End Function

        Public Function SaveFoodSubcategoryAuthorization(Authorization As Model.FoodSubcategoryAuthorization) As Integer Implements Model.IFoodDataService.SaveFoodSubcategoryAuthorization
            Return Service.SaveFoodSubcategoryAuthorization(Authorization)
        End Function

        Public Function DeleteFoodSubcategoryAuthorization(ID As Integer) As Boolean Implements Model.IFoodDataService.DeleteFoodSubcategoryAuthorization
            Return Service.DeleteFoodSubcategoryAuthorization(ID)
        End Function

        Public Function SaveFoods(Foods As List(Of Model.Food)) As Boolean Implements Model.IFoodDataService.SaveFoods
            ' The Food list is saved in one call with a single Boolean result.
            Return Service.SaveFoods(Foods)
        End Function

        Public Function ReserveFoodInstrumentSerialNumbers(ServerID As Integer, Count As Integer) As Decimal Implements Model.IFoodDataService.ReserveFoodInstrumentSerialNumbers
            ' Count is forwarded unchecked, so zero or a negative number reaches the service as
            ' is; the Decimal result has the type IssueFoodInstruments expects for
            ' StartingSerialNumber.
            Return Service.ReserveFoodInstrumentSerialNumbers(ServerID, Count)
        End Function

        Public Function SaveDelayedSignatureFoodInstrumentParticipations(Entries As List(Of Model.DelayedSignatureFoodInstrumentParticipation)) As List(Of Integer) Implements Model.IFoodDataService.SaveDelayedSignatureFoodInstrumentParticipations
            ' Returns a list of Integers for the saved entries; the wrapper does not pair them
            ' with the input items.
            Return Service.SaveDelayedSignatureFoodInstrumentParticipations(Entries)
        End Function

        Public Function GetDelayedSignatureFMFoodInstrumentFMParticipations(FamilyID As Integer?, IndividualID As Integer?, ClinicID As Integer?) As List(Of Model.DelayedSignatureFMFoodInstrumentFMParticipation) Implements Model.IFoodDataService.GetDelayedSignatureFMFoodInstrumentFMParticipations
            ' All three filters are nullable Integers forwarded with Nothing intact.
            Return Service.GetDelayedSignatureFMFoodInstrumentFMParticipations(FamilyID, IndividualID, ClinicID)
        End Function

        Public Function SaveDelayedSignatureFMFoodInstrumentFMParticipations(Entries As List(Of Model.DelayedSignatureFMFoodInstrumentFMParticipation)) As Boolean Implements Model.IFoodDataService.SaveDelayedSignatureFMFoodInstrumentFMParticipations
            Return Service.SaveDelayedSignatureFMFoodInstrumentFMParticipations(Entries)
        End Function

        Public Function SaveDelayedSignatureFarmersMarketParticipations(Participations As List(Of Model.DelayedSignatureFarmersMarketParticipation)) As Boolean Implements Model.IFoodDataService.SaveDelayedSignatureFarmersMarketParticipations
            ' Returns a Boolean, whereas SaveDelayedSignatureParticipation below returns an
            ' Integer for a single record.
            Return Service.SaveDelayedSignatureFarmersMarketParticipations(Participations)
        End Function

        Public Function SaveDelayedSignatureParticipation(Participation As Model.DelayedSignatureParticipation) As Integer Implements Model.IFoodDataService.SaveDelayedSignatureParticipation
            Return Service.SaveDelayedSignatureParticipation(Participation)
        End Function

        Public Function GetReturnedFormula(ID As Integer) As Model.ReturnedFormula Implements Model.IFoodDataService.GetReturnedFormula
            Return Service.GetReturnedFormula(ID)
        End Function

        Public Function SaveReturnedFormula(Returned As Model.ReturnedFormula, MidMonthIncrease As Model.MidMonthIssuedFormula) As Integer Implements Model.IFoodDataService.SaveReturnedFormula
            ' The returned formula and a MidMonthIssuedFormula are sent in one call; the wrapper
            ' passes MidMonthIncrease as given, even when it is Nothing.
            Return Service.SaveReturnedFormula(Returned, MidMonthIncrease)
        End Function

        Public Function GetReturnedFoodSubCategoryDescription(ReturnedInventoryTransactionID As Integer) As String Implements Model.IFoodDataService.GetReturnedFoodSubCategoryDescription
            ' The description String comes from the service; no formatting is applied here.
            Return Service.GetReturnedFoodSubCategoryDescription(ReturnedInventoryTransactionID)
        End Function

        Public Function SaveEBTBenefitReconciliationException(Exception As Model.Lookup.EBTBenefitReconciliationException) As Integer Implements Model.IFoodDataService.SaveEBTBenefitReconciliationException
            ' The parameter named Exception is a data record of type
            ' Model.Lookup.EBTBenefitReconciliationException passed to the service, not something
            ' thrown.
            Return Service.SaveEBTBenefitReconciliationException(Exception)
        End Function

        Public Function GetEBTBenefitActivities(StartDate As Date, EndDate As Date) As List(Of Model.EBTBenefitActivity) Implements Model.IFoodDataService.GetEBTBenefitActivities
            ' StartDate and EndDate are forwarded in order with no range check.
            Return Service.GetEBTBenefitActivities(StartDate, EndDate)
        End Function

        Public Function SaveFarmersMarketFIAndParticipations(Entries As List(Of Model.FarmersMarketFIAndParticipation)) As Model.FarmersMarketIssuanceReturnObject Implements Model.IFoodDataService.SaveFarmersMarketFIAndParticipations
            ' The entries are saved in one call and the FarmersMarketIssuanceReturnObject comes
            ' back unread by the wrapper.
            Return Service.SaveFarmersMarketFIAndParticipations(Entries)
        End Function

        Public Function GetLocalAgencyClinicsFoodCost(LocalAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.FoodCostReport) Implements Model.IFoodDataService.GetLocalAgencyClinicsFoodCost
            Return Service.GetLocalAgencyClinicsFoodCost(LocalAgencyID, StartDate, EndDate)
        End Function

        Public Function SaveEBTRedemptionOverride(Override As Model.EBTRedemptionOverride) As Integer Implements Model.IFoodDataService.SaveEBTRedemptionOverride
            ' Saves one override record and returns the service's Integer unchanged.
            Return Service.SaveEBTRedemptionOverride(Override)
        End Function

        Public Function GetFarmersMarketVendors(FarmersMarketSeasonID As Integer) As List(Of Model.FarmersMarketVendor) Implements Model.IFoodDataService.GetFarmersMarketVendors
            ' Vendors for one season; SaveFarmersMarketVendors below is a Sub that returns
            ' nothing.
            Return Service.GetFarmersMarketVendors(FarmersMarketSeasonID)
        End Function

        Public Sub SaveFarmersMarketVendors(Vendors As List(Of Model.FarmersMarketVendor)) Implements Model.IFoodDataService.SaveFarmersMarketVendors
            Service.SaveFarmersMarketVendors(Vendors)
        End Sub

        Public Function GetEBTRedemptionTransactionDetails(EBTRedemptionTransactionID As Integer) As Tuple(Of Model.EBTRedemptionTransaction, Tuple(Of String, String, String)) Implements Model.IFoodDataService.GetEBTRedemptionTransactionDetails
            ' The nested Tuple carries the transaction as Item1 and three Strings as Item2.Item1
            ' to Item2.Item3; the wrapper does not name or check them.
            Return Service.GetEBTRedemptionTransactionDetails(EBTRedemptionTransactionID)
        End Function

        Public Function SignFoodInstruments(SignatureID As Integer, FoodInstrumentIDs As List(Of Integer), Participations As List(Of Model.DelayedSignatureParticipation)) As Boolean Implements Model.IFoodDataService.SignFoodInstruments
            ' SignatureID, the instrument ID list and the participations travel in one call and
            ' one Boolean comes back, so this wrapper reports no per-instrument outcome.
            Return Service.SignFoodInstruments(SignatureID, FoodInstrumentIDs, Participations)
        End Function

    End Class

End Namespace
