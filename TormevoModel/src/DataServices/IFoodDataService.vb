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

        ' b4: farmers market booklets, participations and seasons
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

    End Interface

End Namespace
