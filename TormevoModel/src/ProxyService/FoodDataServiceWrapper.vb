Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the food data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FoodDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFoodDataService)
        Implements Model.IFoodDataService

        Public Sub New()
            MyBase.New("FoodService")
        End Sub

        Public Function GetFoodCategory(FoodCategoryID As Integer) As Model.FoodCategory Implements Model.IFoodDataService.GetFoodCategory
            Return Service.GetFoodCategory(FoodCategoryID)
        End Function

        Public Function GetUpcsBySubcategoryID(FoodSubcategoryID As Integer, PackageTypesOnly As Boolean) As List(Of Model.UPC) Implements Model.IFoodDataService.GetUpcsBySubcategoryID
            Return Service.GetUpcsBySubcategoryID(FoodSubcategoryID, PackageTypesOnly)
        End Function

        Public Function AddOrUpdateUpc(Upc As Model.UPC) As Integer Implements Model.IFoodDataService.AddOrUpdateUpc
            Return Service.AddOrUpdateUpc(Upc)
        End Function

        Public Function GetProductByFoodSubCategoryID(FoodSubcategoryID As Integer) As Model.Product Implements Model.IFoodDataService.GetProductByFoodSubCategoryID
            Return Service.GetProductByFoodSubCategoryID(FoodSubcategoryID)
        End Function

        Public Function GetMostRecentFIbyFamilyID(FamilyID As Integer, RangeFrom As Date, RangeTo As Date) As Model.FoodInstrument Implements Model.IFoodDataService.GetMostRecentFIbyFamilyID
            Return Service.GetMostRecentFIbyFamilyID(FamilyID, RangeFrom, RangeTo)
        End Function

        Public Function GetParticipationMonthsInRange(FromMonth As Integer, FromYear As Integer, ToMonth As Integer, ToYear As Integer) As List(Of Model.ParticipationMonth) Implements Model.IFoodDataService.GetParticipationMonthsInRange
            Return Service.GetParticipationMonthsInRange(FromMonth, FromYear, ToMonth, ToYear)
        End Function

        Public Function GetParticipationsByIndividualID(IndividualID As Integer) As List(Of Model.Participation) Implements Model.IFoodDataService.GetParticipationsByIndividualID
            Return Service.GetParticipationsByIndividualID(IndividualID)
        End Function

        Public Function GetManualTemplate(ID As Integer) As Model.ManualTemplate Implements Model.IFoodDataService.GetManualTemplate
            Return Service.GetManualTemplate(ID)
        End Function

        Public Function GetFoodByFoodClassification(FoodClassificationID As Integer) As List(Of Model.Food) Implements Model.IFoodDataService.GetFoodByFoodClassification
            Return Service.GetFoodByFoodClassification(FoodClassificationID)
        End Function

        Public Function GetFoodClassification(WicCategoryID As Integer, FoodAgeCategoryID As Integer, FormulaGivenAmountID As Integer, IsMotherOfMultiples As Boolean) As Model.FoodClassification Implements Model.IFoodDataService.GetFoodClassification
            Return Service.GetFoodClassification(WicCategoryID, FoodAgeCategoryID, FormulaGivenAmountID, IsMotherOfMultiples)
        End Function

        Public Function CreateOrUpdateEBA(Request As Model.EBTUpdateEBARequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.CreateOrUpdateEBA
            Return Service.CreateOrUpdateEBA(Request)
        End Function

        Public Function IssueEBTCard(Request As Model.EBTCardIssuanceRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.IssueEBTCard
            Return Service.IssueEBTCard(Request)
        End Function

        Public Function ReplaceEBTCard(Request As Model.EBTCardReplacementRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.ReplaceEBTCard
            Return Service.ReplaceEBTCard(Request)
        End Function

        Public Function ReplaceEBTFarmersMarketCard(Request As Model.EBTCardReplacementRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.ReplaceEBTFarmersMarketCard
            Return Service.ReplaceEBTFarmersMarketCard(Request)
        End Function

        Public Function UnlockEBTCardPIN(Request As Model.EBTUnlockPINRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.UnlockEBTCardPIN
            Return Service.UnlockEBTCardPIN(Request)
        End Function

        Public Function UpdateEBTCardStatus(Request As Model.EBTUpdateCardStatusRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.UpdateEBTCardStatus
            Return Service.UpdateEBTCardStatus(Request)
        End Function

        Public Function UpdateEBTFarmersMarketCardStatus(Request As Model.EBTUpdateCardStatusRequest) As Model.EBTResponseMessage Implements Model.IFoodDataService.UpdateEBTFarmersMarketCardStatus
            Return Service.UpdateEBTFarmersMarketCardStatus(Request)
        End Function

        Public Function DeactivateEBTCardLocalOnly(Request As Model.EBTUpdateCardStatusRequest) As Integer Implements Model.IFoodDataService.DeactivateEBTCardLocalOnly
            Return Service.DeactivateEBTCardLocalOnly(Request)
        End Function

        Public Function GetCardIssuances(Filter As Model.EBTCardIssuanceFilter) As Model.CardIssuanceHistory(Of Model.CardIssuance, Model.CardDeactivation) Implements Model.IFoodDataService.GetCardIssuances
            Return Service.GetCardIssuances(Filter)
        End Function

        Public Function GetFarmersMarketCardIssuances(Filter As Model.EBTCardIssuanceFilter) As Model.CardIssuanceHistory(Of Model.FarmersMarketCardIssuance, Model.FarmersMarketCardDeactivation) Implements Model.IFoodDataService.GetFarmersMarketCardIssuances
            Return Service.GetFarmersMarketCardIssuances(Filter)
        End Function

        Public Function GetFarmersMarketEBANumber(ID As Integer?, FamilyID As Integer?, IndividualID As Integer?, FMNPAccountNumber As String) As List(Of Model.FarmersMarketEBANumber) Implements Model.IFoodDataService.GetFarmersMarketEBANumber
            Return Service.GetFarmersMarketEBANumber(ID, FamilyID, IndividualID, FMNPAccountNumber)
        End Function

        Public Function SaveFarmersMarketEBANumber(EBANumber As Model.FarmersMarketEBANumber) As Boolean Implements Model.IFoodDataService.SaveFarmersMarketEBANumber
            Return Service.SaveFarmersMarketEBANumber(EBANumber)
        End Function

        Public Function IssueFMEBTFoodBenefitsForFosterChild(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As Model.FarmersMarketFoodInstrument, FoodInstrumentType As Model.FoodInstrumentTypeEnum) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.IssueFMEBTFoodBenefitsForFosterChild
            Return Service.IssueFMEBTFoodBenefitsForFosterChild(ServerID, ClinicID, AccountNumber, FoodInstrument, FoodInstrumentType)
        End Function

        Public Function IssueFMEBTFoodBenefitsByFamilyIdentifier(ServerID As Integer, ClinicID As Integer, AccountNumber As String, FoodInstrument As Model.FarmersMarketFoodInstrument, FoodInstrumentType As Model.FoodInstrumentTypeEnum) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.IssueFMEBTFoodBenefitsByFamilyIdentifier
            Return Service.IssueFMEBTFoodBenefitsByFamilyIdentifier(ServerID, ClinicID, AccountNumber, FoodInstrument, FoodInstrumentType)
        End Function

        Public Function ReplaceCurrentEBTFormulaBenefits(ServerID As Integer, FamilyID As Integer, ClinicID As Integer, IssuanceDay As Date, LastIssuanceDay As Date, NewFormula As List(Of Model.FoodIssuanceAggregation), CurrentFormula As List(Of Model.FoodIssuanceAggregation), Participations As List(Of Model.Participation)) As Model.FoodIssuanceReturnObject Implements Model.IFoodDataService.ReplaceCurrentEBTFormulaBenefits
            Return Service.ReplaceCurrentEBTFormulaBenefits(ServerID, FamilyID, ClinicID, IssuanceDay, LastIssuanceDay, NewFormula, CurrentFormula, Participations)
        End Function

        ' b4: farmers market booklets, participations and seasons
        Public Function SaveFarmersMarketFoodInstruments(Instruments As List(Of Model.FarmersMarketFoodInstrument)) As List(Of Integer) Implements Model.IFoodDataService.SaveFarmersMarketFoodInstruments
            Return Service.SaveFarmersMarketFoodInstruments(Instruments)
        End Function

        Public Function GetFarmersMarketFoodInstrumentsByFamily(FamilyID As Integer) As List(Of Model.FarmersMarketFoodInstrument) Implements Model.IFoodDataService.GetFarmersMarketFoodInstrumentsByFamily
            Return Service.GetFarmersMarketFoodInstrumentsByFamily(FamilyID)
        End Function

        Public Sub DeleteFarmersMarketFoodInstruments(IDs As List(Of Integer)) Implements Model.IFoodDataService.DeleteFarmersMarketFoodInstruments
            Service.DeleteFarmersMarketFoodInstruments(IDs)
        End Sub

        Public Sub SaveFarmersMarketParticipations(Participations As List(Of Model.FarmersMarketParticipation)) Implements Model.IFoodDataService.SaveFarmersMarketParticipations
            Service.SaveFarmersMarketParticipations(Participations)
        End Sub

        Public Function GetAllFarmersMarketSeasons() As List(Of Model.FarmersMarketSeason) Implements Model.IFoodDataService.GetAllFarmersMarketSeasons
            Return Service.GetAllFarmersMarketSeasons()
        End Function

    End Class

End Namespace
