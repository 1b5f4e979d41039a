Namespace Tormevo.Model
    ''' <summary>
    ''' UPC record, as the view models read it.
    ''' </summary>
    Public Class UPC
        Inherits ModelBase

        Public Property Code As String
        Public Property FoodSubcategory As FoodSubcategory
        Public Property lkPackageTypeID As Integer?
        Public Property PackageSize As Integer?
        Public Property BenefitQuantity As Integer?
        Public Property IsPLU As Boolean
        Public Property Description As String
        Public Property ShortDescription As String
        Public Property PackageUnitOfMeasure As Lookup.UnitOfMeasure
        Public Property FoodSubcategoryPricingTier As FoodSubcategoryPricingTier
        Public Property IsGeneric As Boolean
        Public Property CodeLength As Integer
        Public Property Manufacturer As Manufacturer
        Public Property ManufacturerID As Integer?
        Public Property IsRebateItem As Boolean
        Public Property CanApplyToWildcard As Boolean
        Public Property CanApplyToSubcat1 As Boolean
        Public Property FoodSubcategoryPricingTierID As Integer?
        Public Property PackageType As Lookup.PackageType
        Public Property IsRequiredForPriceSurvey As Boolean?
        Public Property FoodSubcategoryID As Integer
        Public Property UPCAndDescription As String
        Public Property ctUnitOfMeasureID As Integer?

        ''' <summary>Largest benefit quantity a UPC may carry (a guess: four digits).</summary>
        Public Const BenefitQuantityMaxValue As Integer = 9999
        ''' <summary>Largest package size (a guess: the size column holds up to 99999.99); screens floor it.</summary>
        Public Const PackageSizeMaxValue As Decimal = 99999.99D

        ''' <summary>The name of the package's unit of measure, empty when it has none.</summary>
        Public ReadOnly Property UPCPackageUnitOfMeasure As String
            Get
                Return If(PackageUnitOfMeasure Is Nothing, String.Empty, PackageUnitOfMeasure.Name)
            End Get
        End Property

        ''' <summary>Code and description, as UPCs are named in messages and lists.</summary>
        Public ReadOnly Property UpcDisplay As String
            Get
                Return Code & " - " & Description
            End Get
        End Property

        ''' <summary>Copies every value of this UPC onto the other.</summary>
        Public Sub CopyValuesTo(Target As UPC)
            For Each [property] In GetType(UPC).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

        ''' <summary>Reloads the pricing tier object to the one FoodSubcategoryPricingTierID now names (Nothing for none).</summary>
        Public Sub UpdatePricingTier()
            FoodSubcategoryPricingTier = If(FoodSubcategoryPricingTierID.HasValue, DataServicesFactory.GetFoodDataService().GetFoodSubcategoryPricingTier(FoodSubcategoryPricingTierID.Value), Nothing)
        End Sub

        ''' <summary>Stores the UPC; a new one takes the ID the store gives it.</summary>
        Public Function AddOrUpdateUpc() As Boolean
            ID = DataServicesFactory.GetFoodDataService().AddOrUpdateUpc(Me)
            Return ID > 0
        End Function

        ''' <summary>The UPC of that ID; Nothing when there is none. The store does not use ServerID.</summary>
        Public Shared Function GetUpc(UPCID As Integer, Optional ServerID As Integer? = Nothing) As UPC
            Return DataServicesFactory.GetFoodDataService().GetUpc(UPCID)
        End Function

        ''' <summary>Whether a UPC or PLU with that code is already stored.</summary>
        Public Shared Function UPCPLUExist(Code As String) As Boolean
            Return DataServicesFactory.GetFoodDataService().UPCPLUExist(Code)
        End Function

        Public Shared Function GetAllFoodManufacturers() As List(Of Manufacturer)
            Return Manufacturer.GetAllManufacturers()
        End Function

        ''' <summary>The UPCs the filter finds; only the page it asks for (ordered by its sort fields) when it sets a record count.</summary>
        Public Shared Function FindUpcs(Filter As UpcSearchFilter) As List(Of UPC)
            Dim rows As IEnumerable(Of UPC) = DataServicesFactory.GetFoodDataService().FindUpcs(Filter)
            If Filter.TakeRecordCount <= 0 Then Return rows.ToList()
            Dim sorted As IOrderedEnumerable(Of UPC) = Nothing
            For Each field In If(Filter.SortFields, New List(Of SortDescription))
                Dim prop = GetType(UPC).GetProperty(field.FieldName)
                If prop Is Nothing Then Continue For
                Dim key As Func(Of UPC, Object) = Function(r) prop.GetValue(r)
                Dim descending As Boolean = field.Direction = ListSortDirection.Descending
                If sorted Is Nothing Then
                    sorted = If(descending, rows.OrderByDescending(key), rows.OrderBy(key))
                Else
                    sorted = If(descending, sorted.ThenByDescending(key), sorted.ThenBy(key))
                End If
            Next
            Return If(sorted, rows).Skip(Filter.StartRow).Take(Filter.TakeRecordCount).ToList()
        End Function

        ''' <summary>How many UPCs the filter finds, whatever page it asks for.</summary>
        Public Shared Function FindUpcCount(Filter As UpcSearchFilter) As Integer
            Return DataServicesFactory.GetFoodDataService().FindUpcs(Filter).Count
        End Function

        ''' <summary>Whether any price survey prices this UPC (its code may then not change).</summary>
        Public Shared Function UPCExistsInPriceSurvey(UPCID As Integer) As Boolean
            Return DataServicesFactory.GetFoodDataService().UPCExistsInPriceSurvey(UPCID)
        End Function

        ''' <summary>This UPC's approvals and denials.</summary>
        Public Function GetUpcAuthorizations() As List(Of UpcAuthorization)
            Return DataServicesFactory.GetFoodDataService().GetUpcAuthorizations(ID)
        End Function

        ''' <summary>This UPC's latest approval or denial; Nothing when it has none.</summary>
        Public Function GetUpcAuthorization() As UpcAuthorization
            Return GetUpcAuthorizations().OrderBy(Function(a) a.StartDate).ThenBy(Function(a) a.ID).LastOrDefault()
        End Function

        ''' <summary>Stores the approval or denial against this UPC.</summary>
        Public Function AddOrUpdateAuthorization(Authorization As UpcAuthorization) As Boolean
            Authorization.Upc = Me
            Authorization.ID = DataServicesFactory.GetFoodDataService().AddOrUpdateUpcAuthorization(Authorization)
            Return Authorization.ID > 0
        End Function

        ''' <summary>Every nutrition assessment question, active or not.</summary>
        Public Shared Function GetAllNutritionAssessmentQuestions() As List(Of UpcNutritionAssessmentQuestion)
            Return DataServicesFactory.GetFoodDataService().GetAllUpcNutritionAssessmentQuestions()
        End Function

        ''' <summary>The active questions of this UPC's food category, in their sort order.</summary>
        Public Function GetNutritionAssessmentQuestions() As List(Of UpcNutritionAssessmentQuestion)
            Dim categoryID As Integer = If(FoodSubcategory Is Nothing, 0, FoodSubcategory.FoodCategoryID)
            Return GetAllNutritionAssessmentQuestions().Where(Function(q) q.IsActive AndAlso q.FoodCategoryID = categoryID).OrderBy(Function(q) q.SortOrder).ToList()
        End Function

        ''' <summary>The answers stored for this UPC.</summary>
        Public Function GetNutritionAssessmentAnswers() As List(Of UpcNutritionAssessmentAnswer)
            Return DataServicesFactory.GetFoodDataService().GetUpcNutritionAssessmentAnswers(ID)
        End Function

        ''' <summary>Stores each answer against its UPC; new ones take the IDs the store gives them.</summary>
        Public Shared Function AddOrUpdateNutritionAssessmentAnswers(Answers As IEnumerable(Of UpcNutritionAssessmentAnswer)) As Boolean
            For Each answer In Answers
                answer.ID = DataServicesFactory.GetFoodDataService().AddOrUpdateUpcNutritionAssessmentAnswer(answer)
                If answer.ID <= 0 Then Return False
            Next
            Return True
        End Function

        ''' <summary>Whether any peer group's minimum inventory lists this UPC.</summary>
        Public Shared Function UPCExistsInMinimumInventoryDefinition(UPCID As Integer) As Boolean
            Return DataServicesFactory.GetVendorDataservice().UPCExistsInMinimumInventoryDefinition(UPCID)
        End Function

        ''' <summary>
        ''' What the submitted price surveys statewide say about this UPC (see UpcPriceSurveyStatistics);
        ''' the per-unit prices divide by each UPC's package size.
        ''' </summary>
        Public Sub GetPriceSurveyData(ByRef NumPriceSurveysSubmitted As Integer, ByRef NumPriceSurveysContainingUpcPrice As Integer, ByRef StatewideAvgOfUPCPrice As Decimal?,
                                      ByRef StatewideAvgPerUnitOfUPCPrice As Decimal?, ByRef StatewideAvgPerUnitForAllOtherItemsInCategory As Decimal?,
                                      ByRef StatewideAvgPerUnitForAllOtherItemsInSubcategory As Decimal?, ByRef WholesalePrice As Decimal?, ByRef NumberOfPriceSurveysWithUPC As Integer)
            Dim _Statistics = DataServicesFactory.GetVendorDataservice().GetUpcPriceSurveyStatistics(ID)
            NumPriceSurveysSubmitted = _Statistics.NumberOfPriceSurveysSubmitted
            NumPriceSurveysContainingUpcPrice = _Statistics.NumberOfPriceSurveysContainingUpcPrice
            StatewideAvgOfUPCPrice = _Statistics.AveragePrice
            StatewideAvgPerUnitOfUPCPrice = _Statistics.AveragePricePerUnit
            StatewideAvgPerUnitForAllOtherItemsInCategory = _Statistics.AveragePricePerUnitOfOtherItemsInCategory
            StatewideAvgPerUnitForAllOtherItemsInSubcategory = _Statistics.AveragePricePerUnitOfOtherItemsInSubcategory
            WholesalePrice = _Statistics.WholesalePrice
            NumberOfPriceSurveysWithUPC = _Statistics.NumberOfPriceSurveysWithUpc
        End Sub
    End Class
End Namespace
