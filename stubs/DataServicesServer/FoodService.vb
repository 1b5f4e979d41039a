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
        Throw Lacks("Participation.ID and IndividualID")
    End Function

    Public Function GetManualTemplate(ID As Integer) As ManualTemplate Implements IFoodDataService.GetManualTemplate
        Return Table(Of ManualTemplate).Find(ID)
    End Function

    Public Function GetFoodByFoodClassification(FoodClassificationID As Integer) As List(Of Food) Implements IFoodDataService.GetFoodByFoodClassification
        Return Table(Of Food).Where(Function(f) f.FoodClassificationID = FoodClassificationID)
    End Function

    Public Function GetFoodClassification(WicCategoryID As Integer, FoodAgeCategoryID As Integer, FormulaGivenAmountID As Integer, IsMotherOfMultiples As Boolean) As FoodClassification Implements IFoodDataService.GetFoodClassification
        Throw Lacks("FoodClassification.IsMotherOfMultiples")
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
            Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IsUnrecoverableFailure = True, .EBTResponses = "NoAccount"}
        End If
        FoodInstrument.ClinicID = ClinicID
        Table(Of FarmersMarketFoodInstrument).Save(FoodInstrument)
        Return New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True}
    End Function

    ' b4: farmers market booklets, participations and seasons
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

End Class
