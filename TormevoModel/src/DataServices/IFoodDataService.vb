Namespace Tormevo.Model

    ''' <summary>
    ''' Food benefits: food categories, UPCs, food instruments, participation and EBT cards.
    ''' </summary>
    <ServiceContract()>
    <ServiceKnownType(GetType(Woman))>
    Public Interface IFoodDataService

        ''' <summary>The food category; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFoodCategory(FoodCategoryID As Integer) As FoodCategory

        ''' <summary>The subcategory's UPCs; with PackageTypesOnly only those that stand for a package type.</summary>
        <OperationContract()>
        Function GetUpcsBySubcategoryID(FoodSubcategoryID As Integer, PackageTypesOnly As Boolean) As List(Of UPC)

        ''' <summary>Adds the UPC, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateUpc(Upc As UPC) As Integer

        ''' <summary>The product the food subcategory belongs to; Nothing when none.</summary>
        <OperationContract()>
        Function GetProductByFoodSubCategoryID(FoodSubcategoryID As Integer) As Product

        ''' <summary>Of the family's food instruments usable within the range, the one usable last; Nothing when none.</summary>
        <OperationContract()>
        Function GetMostRecentFIbyFamilyID(FamilyID As Integer, RangeFrom As Date, RangeTo As Date) As FoodInstrument

        ''' <summary>The participation months from the first month through the last.</summary>
        <OperationContract()>
        Function GetParticipationMonthsInRange(FromMonth As Integer, FromYear As Integer, ToMonth As Integer, ToYear As Integer) As List(Of ParticipationMonth)

        <OperationContract()>
        Function GetParticipationsByIndividualID(IndividualID As Integer) As List(Of Participation)

        <OperationContract()>
        Function GetManualTemplate(ID As Integer) As ManualTemplate

        <OperationContract()>
        Function GetFoodByFoodClassification(FoodClassificationID As Integer) As List(Of Food)

        ''' <summary>The food classification of that WIC category, food age category and formula amount; Nothing when none.</summary>
        <OperationContract()>
        Function GetFoodClassification(WicCategoryID As Integer, FoodAgeCategoryID As Integer, FormulaGivenAmountID As Integer, IsMotherOfMultiples As Boolean) As FoodClassification

        ''' <summary>Creates or updates the EBT account (EBA) of the request's family identifier.</summary>
        <OperationContract()>
        Function CreateOrUpdateEBA(Request As EBTUpdateEBARequest) As EBTResponseMessage

        <OperationContract()>
        Function IssueEBTCard(Request As EBTCardIssuanceRequest) As EBTResponseMessage

        <OperationContract()>
        Function ReplaceEBTCard(Request As EBTCardReplacementRequest) As EBTResponseMessage

        <OperationContract()>
        Function ReplaceEBTFarmersMarketCard(Request As EBTCardReplacementRequest) As EBTResponseMessage

        <OperationContract()>
        Function UnlockEBTCardPIN(Request As EBTUnlockPINRequest) As EBTResponseMessage

        <OperationContract()>
        Function UpdateEBTCardStatus(Request As EBTUpdateCardStatusRequest) As EBTResponseMessage

        <OperationContract()>
        Function UpdateEBTFarmersMarketCardStatus(Request As EBTUpdateCardStatusRequest) As EBTResponseMessage

        ''' <summary>Deactivates the card here only, without telling the EBT system; returns how many cards were deactivated.</summary>
        <OperationContract()>
        Function DeactivateEBTCardLocalOnly(Request As EBTUpdateCardStatusRequest) As Integer

        ''' <summary>The WIC cards issued to and deactivated for the filter's family or foster child.</summary>
        <OperationContract()>
        Function GetCardIssuances(Filter As EBTCardIssuanceFilter) As CardIssuanceHistory(Of CardIssuance, CardDeactivation)

        ''' <summary>The farmers' market cards issued to and deactivated for the filter's family or foster child.</summary>
        <OperationContract()>
        Function GetFarmersMarketCardIssuances(Filter As EBTCardIssuanceFilter) As CardIssuanceHistory(Of FarmersMarketCardIssuance, FarmersMarketCardDeactivation)

        ''' <summary>The farmers' market account numbers that match every argument given (Nothing or empty: any).</summary>
        <OperationContract()>
        Function GetFarmersMarketEBANumber(ID As Integer?, FamilyID As Integer?, IndividualID As Integer?, FMNPAccountNumber As String) As List(Of FarmersMarketEBANumber)

        <OperationContract()>
        Function SaveFarmersMarketEBANumber(EBANumber As FarmersMarketEBANumber) As Boolean

        ''' <summary>Issues the farmers' market benefits of the food instrument to a foster child's account (AccountNumber).</summary>
        <OperationContract()>
        Function IssueFMEBTFoodBenefitsForFosterChild(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As FarmersMarketFoodInstrument, FoodInstrumentType As FoodInstrumentTypeEnum) As FoodIssuanceReturnObject

        ''' <summary>Issues the farmers' market benefits of the food instrument to a family's account (AccountNumber).</summary>
        <OperationContract()>
        Function IssueFMEBTFoodBenefitsByFamilyIdentifier(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As FarmersMarketFoodInstrument, FoodInstrumentType As FoodInstrumentTypeEnum) As FoodIssuanceReturnObject

        ''' <summary>Replaces the family's current formula benefits of the issuance period with the new formula.</summary>
        <OperationContract()>
        Function ReplaceCurrentEBTFormulaBenefits(ServerID As Integer, FamilyID As Integer, ClinicID As Integer, IssuanceDay As Date, LastIssuanceDay As Date, NewFormula As List(Of FoodIssuanceAggregation), CurrentFormula As List(Of FoodIssuanceAggregation), Participations As List(Of Participation)) As FoodIssuanceReturnObject

        ' Food-benefit and M-O operations
        <OperationContract()>
        Function SearchProducts(ProductID As Integer?, Name As String, ProductTypeIDs As List(Of Integer)) As List(Of Product)

        <OperationContract()>
        Function GetProducts(ProductTypeID As Integer) As List(Of Product)

        <OperationContract()>
        Function GetProduct(ProductID As Integer) As Product

        <OperationContract()>
        Function GetAllFoodCategories() As List(Of FoodCategory)

        <OperationContract()>
        Function GetAllAllowablePerClassification(FoodClassificationID As Integer) As List(Of FoodCategory)

        <OperationContract()>
        Function GetFoodSubcategory(FoodSubcategoryID As Integer) As FoodSubcategory

        <OperationContract()>
        Function GetAllFoodSubcategoriesAllowed(ID As Integer) As IList(Of FoodSubcategory)

        <OperationContract()>
        Function GetFoodSubcategoriesActiveNow(ID As Integer) As List(Of FoodSubcategory)

        <OperationContract()>
        Function GetFoodSubcategoryMaintenanceONLY(ID As Integer) As FoodSubcategory

        <OperationContract()>
        Function GetFoodSubcategories(ID As Integer) As List(Of FoodSubcategory)

        <OperationContract()>
        Function GetOverrideHistory(ID As Integer) As List(Of FoodInstrumentOverrideWithVendor)

        <OperationContract()>
        Function UpdatePrintDates(FoodInstrumentsList As List(Of FoodInstrument)) As Boolean

        <OperationContract()>
        Function GetFoodInstrumentBySerialNumber(SerialNumber As Long) As FoodInstrument

        <OperationContract()>
        Function GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart As Date, DateCounterEnd As Date, ClinicIDList As List(Of Integer)) As List(Of FoodInstrument)

        <OperationContract()>
        Function GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID As Integer) As Integer

        <OperationContract()>
        Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As String, ToList As List(Of FoodInstrument), CashValue As Integer) As FoodIssuanceReturnObject

        <OperationContract()>
        Function CreateFINumberString(FoodInstruments As List(Of FoodInstrument)) As String

        <OperationContract()>
        Function IssueFoodInstruments(ServerID As Integer, NewFoodInstruments As List(Of FoodInstrument), StartingSerialNumber As Decimal, Offline As Boolean) As List(Of FoodInstrument)

        <OperationContract()>
        Function CalculateTotalRedemptionAmount(GetStateAgencyID As Integer, ID As Integer) As Decimal

        <OperationContract()>
        Function GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID As Integer) As EBTRedemptionTransaction

        <OperationContract()>
        Function GetAllEBTTransactionDetailsForClinicView(StartDate As Date, EndDate As Date, ID As Integer) As List(Of JournalTransactionHistory)

        <OperationContract()>
        Function GetAllEBTTransactionDetailsForVendorView(Filter As EBTTransactionByVendorSearchCriteria) As List(Of JournalTransactionHistory)

        <OperationContract()>
        Function GetAllEBTTransactionCountForVendorView(Filter As EBTTransactionByVendorSearchCriteria) As Integer

        <OperationContract()>
        Function GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID As Integer) As EBTRedemptionTransactionDetail

        <OperationContract()>
        Function GetMaximumFoodQuantityBySubCategory(ID As Integer, ID2 As Integer) As Integer

        <OperationContract()>
        Function UpdateFoodListByFoodCategory(FoodClassificationID As Integer, ID As Integer, MaximumQuantity As Integer, Quantity As Integer) As Boolean

        <OperationContract()>
        Function GetFoodsByFoodClassificationIDMaintenanceONLY(ID As Integer) As List(Of Food)

        <OperationContract()>
        Function GetFoodsForAllSubcategories() As List(Of Food)

        <OperationContract()>
        Function GetFoodsByFoodClassificationID(FoodClassificationID As Integer) As List(Of Food)

        <OperationContract()>
        Function GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID As Integer, FoodCategoryID As Integer, MedicallyPrescribedSubcatIDs As List(Of Integer)) As List(Of FoodSubcategory)

        <OperationContract()>
        Function GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Food

        <OperationContract()>
        Function GetFoodsBySubcategoryMaintenanceONLY(ID As Integer) As List(Of Food)

        <OperationContract()>
        Function GetDefaultFoodPrescription(FoodClassificationID As Integer) As List(Of Food)

        <OperationContract()>
        Function GetAllAllowableFood(FoodClassificationID As Integer) As List(Of Food)

        <OperationContract()>
        Function GetIssuedFormulaFromInventoryOrWarehouse(ClinicID As Integer, LocalAgencyID As Integer, StateAgencyID As Integer, FamilyWICID As String, StartDate As Date, EndDate As Date, IsIncludeFormulaWareHouse As Boolean) As List(Of FormulaIssued)

        <OperationContract()>
        Function GetAllManualTemplateTypes() As List(Of ManualTemplate)

        ''' <summary>The family members who can be issued food instruments now.</summary>
        <OperationContract()>
        Function GetEligibleFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance)

        ''' <summary>The family members who can be issued farmers' market benefits this season.</summary>
        <OperationContract()>
        Function GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance)

        ''' <summary>The family's issuance days.</summary>
        <OperationContract()>
        Function GetFamilyIssuanceDays(FamilyID As Integer) As List(Of FamilyIssuanceDay)

        ''' <summary>The food instruments still waiting for a signature.</summary>
        <OperationContract()>
        Function GetAllDelayedSignatureFoodInstruments() As List(Of FoodInstrument)

        ''' <summary>The farmers' market food instruments still waiting for a signature.</summary>
        <OperationContract()>
        Function GetAllDelayedSignatureFarmersMarketFoodInstruments() As List(Of FarmersMarketFoodInstrument)

        ''' <summary>The manual food instrument templates.</summary>
        <OperationContract()>
        Function GetManualTemplateTypes() As List(Of ManualTemplate)

        ''' <summary>The standard food packages.</summary>
        <OperationContract()>
        Function GetStandardPackageTypes() As List(Of ManualTemplate)

        ''' <summary>The proration of the first month's benefits for the issuance day.</summary>
        <OperationContract()>
        Function GetFirstMonthBenefitProration(IssuanceDay As Integer) As ProrationRule

        ''' <summary>The food instrument's details.</summary>
        <OperationContract()>
        Function GetFoodInstrumentDetails(FoodInstrumentID As Integer) As List(Of FoodInstrumentDetail)

        ''' <summary>How many food instruments of the month expired unredeemed.</summary>
        <OperationContract()>
        Function GetTotalFoodInstrumentsExpired(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer

        ''' <summary>How many food instruments of the month were redeemed.</summary>
        <OperationContract()>
        Function GetTotalFoodInstrumentsRedeemed(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer

        ''' <summary>How many food instruments of the month were voided.</summary>
        <OperationContract()>
        Function GetTotalFoodInstrumentsVoided(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer

        ''' <summary>The amount paid for the month's redeemed food instruments.</summary>
        <OperationContract()>
        Function CalculateTotalFIRedemptionPaidAmount(ParticipationMonthID As Integer, StateAgencyID As Integer) As Decimal

        ''' <summary>The farmers' market season the clinic is in today; Nothing when none.</summary>
        <OperationContract()>
        Function DetermineIfClinicIsInAFarmersMarketSeason(ClinicID As Integer) As FarmersMarketSeason

        ''' <summary>The state's farmers' market eligibility for this year.</summary>
        <OperationContract()>
        Function GetFarmersMarketStateEligibilityforCurrentYear() As FarmersMarketStateEligibility

        ''' <summary>The farmers' market funds issued so far.</summary>
        <OperationContract()>
        Function GetFarmersMarketFundsUsed(Clinic As Integer, LocalAgencyID As Integer, StateAgencyID As Integer) As Decimal

        ''' <summary>The family's current food instrument participations.</summary>
        <OperationContract()>
        Function GetCurrentFoodInstrumentParticipations(FamilyID As Integer) As List(Of Participation)

        ''' <summary>The family's current farmers' market participations.</summary>
        <OperationContract()>
        Function GetCurrentFarmersMarketFoodInstrumentParticipations(FamilyID As Integer) As List(Of FarmersMarketParticipation)

        ''' <summary>The void record of the food instrument; Nothing when not voided.</summary>
        <OperationContract()>
        Function GetFoodInstrumentVoid(FoodInstrumentID As Integer) As FoodInstrumentVoid

        ''' <summary>The food instruments of the serial number range in the creation status.</summary>
        <OperationContract()>
        Function GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber As Long, EndingSerialNumber As Long, FICreationStatusID As Integer, IsOnline As Boolean?) As List(Of FoodInstrument)

        ''' <summary>Saves the food instruments.</summary>
        <OperationContract()>
        Function SaveOrUpdateFoodInstrumentsList(FoodInstruments As List(Of FoodInstrument)) As Boolean

        ''' <summary>Sets the range's food instruments back to pending.</summary>
        <OperationContract()>
        Function UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber As Long, EndingSerialNumber As Long) As Boolean

        ''' <summary>The food instruments issued to the family, without those voided unless IncludeVoided.</summary>
        <OperationContract()>
        Function GetFoodInstrumentsByFamily(FamilyID As Integer, IncludeVoided As Boolean) As List(Of FoodInstrument)

        ''' <summary>Voids the food instruments.</summary>
        <OperationContract()>
        Function VoidSelectedFoodInstruments(ClinicID As Integer, FoodInstrumentIDs As List(Of Integer), VoidReason As Integer, VoidDate As Date) As Boolean

        ''' <summary>Voids the farmers' market food instruments.</summary>
        <OperationContract()>
        Function VoidSelectedFarmersMarketFoodInstruments(FoodInstrumentIDs As List(Of Integer), Criteria As Integer, VoidDate As Date, PrintNew As Boolean) As Boolean

        ''' <summary>Of the food instruments, those whose EBT issuance failed before.</summary>
        <OperationContract()>
        Function DeterminePreviousEBTIssuanceFailures(FoodInstrumentIDs As List(Of Integer)) As List(Of Integer)

        ''' <summary>Adds the food instrument, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveFoodInstrument(ServerID As Integer, FoodInstrument As FoodInstrument) As Integer

        ''' <summary>Adds the food subcategory, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveFoodSubcategory(FoodSubcategory As FoodSubcategory) As Integer

        ''' <summary>The subcategories whose descriptions, and whose categories' descriptions, contain the texts (any case).</summary>
        <OperationContract()>
        Function SearchFoodSubcategoriesByName(CategoryDescription As String, SubCategoryDescription As String) As List(Of FoodSubcategory)

        ''' <summary>The food category's subcategories active on the date.</summary>
        <OperationContract()>
        Function GetActiveFoodSubcategories(FoodCategoryID As Integer, AsOfDate As Date) As List(Of FoodSubcategory)

        ''' <summary>Issues the food instruments to the family's EBT account; a failure when there is no account.</summary>
        <OperationContract()>
        Function IssueEBTFoodBenefits(LocationID As Integer, FamilyWicID As String, FoodInstruments As List(Of FoodInstrument), IsOffline As Boolean, RetryCount As Integer) As FoodIssuanceReturnObject

        ' Farmers market booklets, participations and seasons
        ''' <summary>Saves the booklets; returns their IDs in the same order.</summary>
        <OperationContract()>
        Function SaveFarmersMarketFoodInstruments(Instruments As List(Of FarmersMarketFoodInstrument)) As List(Of Integer)

        ''' <summary>The family's booklets.</summary>
        <OperationContract()>
        Function GetFarmersMarketFoodInstrumentsByFamily(FamilyID As Integer) As List(Of FarmersMarketFoodInstrument)

        ''' <summary>Deletes the booklets.</summary>
        <OperationContract()>
        Sub DeleteFarmersMarketFoodInstruments(IDs As List(Of Integer))

        ''' <summary>Saves the participations.</summary>
        <OperationContract()>
        Sub SaveFarmersMarketParticipations(Participations As List(Of FarmersMarketParticipation))

        <OperationContract()>
        Function GetAllFarmersMarketSeasons() As List(Of FarmersMarketSeason)
        ''' <summary>The EBT messages sent for the family, or for the (foster child) individual.</summary>
        <OperationContract()>
        Function GetEBTActivityHistory(FamilyID As Integer?, IndividualID As Integer?) As List(Of EBTActivityHistory)

        ''' <summary>Sends a failed EBT message again; the response code, or Nothing when the message is not in the failure log.</summary>
        <OperationContract()>
        Function ReprocessEBTFailure(FailureLogID As Integer, MessageTypeID As Integer) As String

        ''' <summary>Stores the alternate unit of measure; returns its ID.</summary>
        <OperationContract()>
        Function SaveAlternateUnitOfMeasure(UnitOfMeasure As AlternateUnitOfMeasure) As Integer

        ''' <summary>The food classification with this ID, or Nothing.</summary>
        <OperationContract()>
        Function GetFoodClassificationByID(ID As Integer) As FoodClassification

        ''' <summary>Every food classification.</summary>
        <OperationContract()>
        Function GetAllFoodClassifications() As List(Of FoodClassification)

        ''' <summary>The delayed-signature food instrument participations of the family's food instruments.</summary>
        <OperationContract()>
        Function GetDelayedSignatureFoodInstrumentParticipations(FamilyID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation)

        ''' <summary>The delayed-signature food instrument participations whose participation is the individual's.</summary>
        <OperationContract()>
        Function GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(IndividualID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation)

        ''' <summary>The delayed-signature food instrument participations of the clinic's food instruments.</summary>
        <OperationContract()>
        Function GetDelayedSignatureFoodInstrumentParticipationsByClinicID(ClinicID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation)


        ''' <summary>The UPC of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetUpc(UPCID As Integer) As UPC

        ''' <summary>Whether a UPC or PLU with that code is stored.</summary>
        <OperationContract()>
        Function UPCPLUExist(Code As String) As Boolean

        ''' <summary>The UPCs that match every field the filter sets (code and description by part), by code; paging is left to the caller.</summary>
        <OperationContract()>
        Function FindUpcs(Filter As UpcSearchFilter) As List(Of UPC)

        ''' <summary>Whether any price survey lists the code of the UPC of that ID.</summary>
        <OperationContract()>
        Function UPCExistsInPriceSurvey(UPCID As Integer) As Boolean

        ''' <summary>The approvals and denials of the UPC of that ID.</summary>
        <OperationContract()>
        Function GetUpcAuthorizations(UPCID As Integer) As List(Of UpcAuthorization)

        ''' <summary>Adds the approval or denial, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateUpcAuthorization(Authorization As UpcAuthorization) As Integer

        ''' <summary>The pricing tier of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFoodSubcategoryPricingTier(ID As Integer) As FoodSubcategoryPricingTier

        ''' <summary>Every UPC nutrition assessment question.</summary>
        <OperationContract()>
        Function GetAllUpcNutritionAssessmentQuestions() As List(Of UpcNutritionAssessmentQuestion)

        ''' <summary>Adds the question, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateUpcNutritionAssessmentQuestion(Question As UpcNutritionAssessmentQuestion) As Integer

        ''' <summary>The nutrition assessment answers stored for the UPC of that ID.</summary>
        <OperationContract()>
        Function GetUpcNutritionAssessmentAnswers(UPCID As Integer) As List(Of UpcNutritionAssessmentAnswer)

        ''' <summary>Adds the answer, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateUpcNutritionAssessmentAnswer(Answer As UpcNutritionAssessmentAnswer) As Integer

        ''' <summary>The pricing tiers of the food subcategory.</summary>
        <OperationContract()>
        Function GetPricingTiersBySubcatID(FoodSubcategoryID As Integer) As List(Of FoodSubcategoryPricingTier)

        ''' <summary>Every pricing tier; the default tiers only when IncludeDefaults.</summary>
        <OperationContract()>
        Function GetAllPricingTiers(IncludeDefaults As Boolean) As List(Of FoodSubcategoryPricingTier)

        ''' <summary>Stores the pricing tiers; whether they were stored.</summary>
        <OperationContract()>
        Function SavePricingTiers(Tiers As List(Of FoodSubcategoryPricingTier)) As Boolean

        ''' <summary>Removes the pricing tier; whether it was there.</summary>
        <OperationContract()>
        Function DeletePricingTier(ID As Integer) As Boolean

        <OperationContract()>
        Function GetFoodInstrumentRejectionsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of FoodInstrumentRejection)

        <OperationContract()>
        Function GetFoodInstrumentReconciliationExceptionbyId(ID As Integer) As FoodInstrumentReconciliationException

        <OperationContract()>
        Function GetFIReconciliationExceptionBySerialNumber(SerialNumber As String) As List(Of FoodInstrumentReconciliationException)

        <OperationContract()>
        Function GetFIReconciliationExceptionByExceptionDate(StartDate As Date, EndDate As Date) As List(Of FoodInstrumentReconciliationException)

        <OperationContract()>
        Function GetEBTVoidbyId(ID As Integer) As EBTVoid

        ''' <summary>The state agency's farmers' market rules for the fiscal year; Nothing when none are kept.</summary>
        <OperationContract()>
        Function GetFarmersMarketStateEligibility(FiscalYearID As Integer, StateAgencyID As Integer) As FarmersMarketStateEligibility

        ''' <summary>The latest last-use date of the family's food instruments; Nothing when it has none.</summary>
        <OperationContract()>
        Function GetFoodLastUseDateForFamily(FamilyID As Integer) As Date?

        ''' <summary>Replaces the alternating quantities of the food classification with these.</summary>
        <OperationContract()>
        Sub SaveAlternatingQuantityDefinition(FoodClassificationID As Integer, Quantities As List(Of FoodAlternatingQuantity))

        ''' <summary>The alternating quantities of the food classification.</summary>
        <OperationContract()>
        Function GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID As Integer) As List(Of FoodAlternatingQuantity)

        ''' <summary>The front and back images of the redeemed check of that serial number.</summary>
        <OperationContract()>
        Function GetCheckImage(SerialNumber As Integer) As Tuple(Of Byte(), Byte())

        ''' <summary>The IDs of the clinic's food instruments with formula from its inventory (or the CAP warehouse) not yet signed for.</summary>
        <OperationContract()>
        Function GetFormulaInventoryFoodInstrumentIDsWithSignaturePending(ClinicID As Integer, CAPWarehouse As Boolean) As List(Of Integer)

        ''' <summary>Puts the new details on the food instrument in place of the ones read with it; reports a concurrent change when the stored details differ from those.</summary>
        <OperationContract()>
        Function ReplaceFoodInstrumentDetails(FoodInstrumentID As Integer, OriginalDetails As List(Of FoodInstrumentDetail), NewDetails As List(Of FoodInstrumentDetail)) As FoodIssuanceReturnObject

        ''' <summary>Those of the individuals who have a delayed signature participation still pending (not deleted, not disregarded).</summary>
        <OperationContract()>
        Function GetIndividualIDsWithPendingDelayedSignatureParticipations(IndividualIDs As List(Of Integer)) As List(Of Integer)

        ''' <summary>The food prescriptions (with their details) of those individuals.</summary>
        <OperationContract()>
        Function GetFoodPrescriptionsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of FoodPrescription)

        ''' <summary>Saves the food prescription with its details (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveFoodPrescription(Prescription As FoodPrescription) As Integer

        ''' <summary>Saves the maximum-quantity-per-food-instrument rule of a subcategory (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveFoodDistributionRuleMaximumQuantityPerFI(Rule As FoodDistributionRuleMaximumQuantityPerFI) As Integer

        ''' <summary>Saves the maximum quantity per food instrument (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveMaximumQuantityPerFI(Maximum As Lookup.MaximumQuantityPerFI) As Integer

        ''' <summary>The purchase sizes of the food subcategory.</summary>
        <OperationContract()>
        Function GetFoodPurchaseSizes(FoodSubcategoryID As Integer) As List(Of FoodPurchaseSize)

        ''' <summary>Saves the purchase size (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveFoodPurchaseSize(PurchaseSize As FoodPurchaseSize) As Integer

        ''' <summary>Deletes the purchase size; False when there was none.</summary>
        <OperationContract()>
        Function DeleteFoodPurchaseSize(ID As Integer) As Boolean

        ''' <summary>The authorization timeframes of the food subcategory (of that category).</summary>
        <OperationContract()>
        Function GetFoodSubcategoryAuthorizations(FoodCategoryID As Integer, FoodSubcategoryID As Integer) As List(Of FoodSubcategoryAuthorization)

        ''' <summary>Saves the authorization timeframe (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveFoodSubcategoryAuthorization(Authorization As FoodSubcategoryAuthorization) As Integer

        ''' <summary>Deletes the authorization timeframe; False when there was none.</summary>
        <OperationContract()>
        Function DeleteFoodSubcategoryAuthorization(ID As Integer) As Boolean

        ''' <summary>Saves the foods (their quantities per food package).</summary>
        <OperationContract()>
        Function SaveFoods(Foods As List(Of Food)) As Boolean

        ''' <summary>Reserves a block of that many food instrument serial numbers on the server; returns the first.</summary>
        <OperationContract()>
        Function ReserveFoodInstrumentSerialNumbers(ServerID As Integer, Count As Integer) As Decimal

        ''' <summary>Saves the delayed-signature entries (new when ID is 0); returns their IDs in order.</summary>
        <OperationContract()>
        Function SaveDelayedSignatureFoodInstrumentParticipations(Entries As List(Of DelayedSignatureFoodInstrumentParticipation)) As List(Of Integer)

        ''' <summary>The farmers' market delayed-signature entries of the family's, the individual's or the clinic's food instruments (each filter given).</summary>
        <OperationContract()>
        Function GetDelayedSignatureFMFoodInstrumentFMParticipations(FamilyID As Integer?, IndividualID As Integer?, ClinicID As Integer?) As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)

        ''' <summary>Saves the farmers' market delayed-signature entries (new when ID is 0).</summary>
        <OperationContract()>
        Function SaveDelayedSignatureFMFoodInstrumentFMParticipations(Entries As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)) As Boolean

        ''' <summary>Saves the farmers' market participations waiting for a signature, with their food instrument entries.</summary>
        <OperationContract()>
        Function SaveDelayedSignatureFarmersMarketParticipations(Participations As List(Of DelayedSignatureFarmersMarketParticipation)) As Boolean

        ''' <summary>Saves the participation waiting for a signature (without its entries; new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveDelayedSignatureParticipation(Participation As DelayedSignatureParticipation) As Integer

        ''' <summary>The formula return of that ID with its issued and voided food instruments; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetReturnedFormula(ID As Integer) As ReturnedFormula

        ''' <summary>Saves the formula return (new when ID is 0) with the mid-month formula increase it made, if any; returns its ID.</summary>
        <OperationContract()>
        Function SaveReturnedFormula(Returned As ReturnedFormula, MidMonthIncrease As MidMonthIssuedFormula) As Integer

        ''' <summary>The description of the formula a return sent back to inventory by that inventory transaction; Nothing when no return names it.</summary>
        <OperationContract()>
        Function GetReturnedFoodSubCategoryDescription(ReturnedInventoryTransactionID As Integer) As String

        ''' <summary>Saves the EBT benefit reconciliation exception (its outcome); returns its ID.</summary>
        <OperationContract()>
        Function SaveEBTBenefitReconciliationException(Exception As Lookup.EBTBenefitReconciliationException) As Integer

        ''' <summary>The EBT benefit activities from StartDate to EndDate (both included): food instruments issued as EBT, and EBT voids by their first use date.</summary>
        <OperationContract()>
        Function GetEBTBenefitActivities(StartDate As Date, EndDate As Date) As List(Of EBTBenefitActivity)

        ''' <summary>Saves each participation with its farmers' market food instruments (the links name them); the IDs come back in the order sent.</summary>
        <OperationContract()>
        Function SaveFarmersMarketFIAndParticipations(Entries As List(Of FarmersMarketFIAndParticipation)) As FarmersMarketIssuanceReturnObject




        ''' <summary>For each clinic of the local agency, the food cost (amounts paid) of its food instruments whose first day to use falls in the period, and the families they went to.</summary>
        <OperationContract()>
        Function GetLocalAgencyClinicsFoodCost(LocalAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of FoodCostReport)

        ''' <summary>Saves the payment override of a redeemed item (new when ID is 0) and pays the item its TotalPayment; returns the override's ID.</summary>
        <OperationContract()>
        Function SaveEBTRedemptionOverride(Override As EBTRedemptionOverride) As Integer

        ''' <summary>The farmers and markets of the farmers' market season.</summary>
        <OperationContract()>
        Function GetFarmersMarketVendors(FarmersMarketSeasonID As Integer) As List(Of FarmersMarketVendor)

        ''' <summary>Saves the farmers and markets (new when ID is 0); a farmer's (market's) records share the ID of its stamp's first record.</summary>
        <OperationContract()>
        Sub SaveFarmersMarketVendors(Vendors As List(Of FarmersMarketVendor))

        ''' <summary>The EBT redemption transaction with its detail lines, the card holder's first and last name, and the card's number; Nothing when there is no such transaction.</summary>
        <OperationContract()>
        Function GetEBTRedemptionTransactionDetails(EBTRedemptionTransactionID As Integer) As Tuple(Of EBTRedemptionTransaction, Tuple(Of String, String, String))

        ''' <summary>
        ''' Records the signature taken for the food instruments: each names it, and each participation
        ''' that waited for it is counted (a stored one no longer waits).
        ''' </summary>
        <OperationContract()>
        Function SignFoodInstruments(SignatureID As Integer, FoodInstrumentIDs As List(Of Integer), Participations As List(Of DelayedSignatureParticipation)) As Boolean

    End Interface

End Namespace
