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
        Function GetAllAllowablePerClassification(FoodClassificationID As Integer) As Object

        <OperationContract()>
        Function GetFoodSubcategory(FoodSubcategoryID As Integer) As FoodSubcategory

        <OperationContract()>
        Function GetAllFoodSubcategoriesAllowed(ID As Integer) As IList(Of FoodSubcategory)

        <OperationContract()>
        Function GetFoodSubcategoriesActiveNow(ID As Integer) As List(Of FoodSubcategory)

        <OperationContract()>
        Function GetFoodSubcategoryMaintenanceONLY(ID As Integer) As Object

        <OperationContract()>
        Function GetFoodSubcategories(ID As Integer) As List(Of FoodSubcategory)

        <OperationContract()>
        Function GetOverrideHistory(ID As Integer) As List(Of FoodInstrumentOverrideWithVendor)

        <OperationContract()>
        Function UpdatePrintDates(FoodInstrumentsList As Object) As Boolean

        <OperationContract()>
        Function GetFoodInstrumentBySerialNumber(SerialNumber As Object) As Object

        <OperationContract()>
        Function GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart As Object, DateCounterEnd As Object, ClinicIDList As Object) As Object

        <OperationContract()>
        Function GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID As Integer) As Object

        <OperationContract()>
        Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As String, ToList As List(Of FoodInstrument), CashValue As Integer) As FoodIssuanceReturnObject

        <OperationContract()>
        Function CreateFINumberString(FoodInstruments As Object) As String

        <OperationContract()>
        Function IssueFoodInstruments(DisconnectedServerID As Integer, NewFoodInstruments As Object, Arg2 As Object, Online As Object) As Boolean

        <OperationContract()>
        Function CalculateTotalRedemptionAmount(GetStateAgencyID As Integer, ID As Integer) As Object

        <OperationContract()>
        Function GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID As Integer) As EBTRedemptionTransaction

        <OperationContract()>
        Function GetAllEBTTransactionDetailsForClinicView(StartDate As Date, EndDate As Date, ID As Integer) As Object

        <OperationContract()>
        Function GetAllEBTTransactionDetailsForVendorView(Filter As Object) As List(Of JournalTransactionHistory)

        <OperationContract()>
        Function GetAllEBTTransactionCountForVendorView(Filter As Object) As Object

        <OperationContract()>
        Function GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID As Integer) As EBTRedemptionTransactionDetail

        <OperationContract()>
        Function GetMaximumFoodQuantityBySubCategory(ID As Integer, ID2 As Integer) As Object

        <OperationContract()>
        Function UpdateFoodListByFoodCategory(FoodClassificationID As Integer, ID As Integer, MaximumQuantity As Object, Quantity As Object) As Boolean

        <OperationContract()>
        Function GetFoodsByFoodClassificationIDMaintenanceONLY(ID As Integer) As List(Of Food)

        <OperationContract()>
        Function GetFoodsForAllSubcategories() As List(Of Food)

        <OperationContract()>
        Function GetFoodsByFoodClassificationID(FoodClassificationID As Integer) As Object

        <OperationContract()>
        Function GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID As Integer, FoodCategoryID As Integer, MedicallyPrescribedSubcatIDs As Object) As List(Of FoodSubcategory)

        <OperationContract()>
        Function GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Food

        <OperationContract()>
        Function GetFoodsBySubcategoryMaintenanceONLY(ID As Integer) As List(Of Food)

        <OperationContract()>
        Function GetDefaultFoodPrescription(FoodClassificationID As Integer) As Object

        <OperationContract()>
        Function GetAllAllowableFood(FoodClassificationID As Integer) As Object

        <OperationContract()>
        Function GetIssuedFormulaFromInventoryOrWarehouse(ClinicID As Integer, LocalAgencyID As Integer, StateAgencyID As Integer, FamilyWICID As Integer, StartDate As Date, EndDate As Date, IsIncludeFormulaWareHouse As Object) As Object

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
        Function GetFirstMonthBenefitProration(IssuanceDay As FamilyIssuanceDay) As ProrationRule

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
        Function GetFarmersMarketStateEligibilityforCurrentYear() As Object

        ''' <summary>The farmers' market funds issued so far.</summary>
        <OperationContract()>
        Function GetFarmersMarketFundsUsed(Clinic As Object, LocalAgencyID As Integer, StateAgencyID As Integer) As Decimal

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
        Function GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber As Object, EndingSerialNumber As Object, FICreationStatusID As Integer, IsOnline As Boolean?) As List(Of FoodInstrument)

        ''' <summary>Saves the food instruments.</summary>
        <OperationContract()>
        Function SaveOrUpdateFoodInstrumentsList(FoodInstruments As List(Of FoodInstrument)) As Boolean

        ''' <summary>Sets the range's food instruments back to pending.</summary>
        <OperationContract()>
        Function UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber As Object, EndingSerialNumber As Object) As Boolean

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

        ''' <summary>The front and back images of the redeemed check of that serial number.</summary>
        <OperationContract()>
        Function GetCheckImage(SerialNumber As Integer) As Tuple(Of Byte(), Byte())

    End Interface

End Namespace
