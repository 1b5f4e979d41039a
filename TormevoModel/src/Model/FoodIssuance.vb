Namespace Tormevo.Model

    ''' <summary>
    ''' Food benefit issuance: who can be issued, the food instruments issued, voided and redeemed.
    ''' </summary>
    Public NotInheritable Class FoodIssuance

        Private Sub New()
        End Sub

        ''' <summary>The family members who can be issued food instruments now.</summary>
        Public Shared Function GetEligibleFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance)
            Return DataServicesFactory.GetFoodDataService().GetEligibleFoodInstrumentIssuanceMembers(Family)
        End Function

        ''' <summary>The family members who can be issued farmers' market benefits this season.</summary>
        Public Shared Function GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(Family As Family) As List(Of FoodInstrumentIssuance)
            Return DataServicesFactory.GetFoodDataService().GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(Family)
        End Function

        ''' <summary>The family's issuance days.</summary>
        Public Shared Function GetFamilyIssuanceDays(FamilyID As Integer) As List(Of FamilyIssuanceDay)
            Return DataServicesFactory.GetFoodDataService().GetFamilyIssuanceDays(FamilyID)
        End Function

        ''' <summary>The food instruments still waiting for a signature.</summary>
        Public Shared Function GetAllDelayedSignatureFoodInstruments() As List(Of FoodInstrument)
            Return DataServicesFactory.GetFoodDataService().GetAllDelayedSignatureFoodInstruments()
        End Function

        ''' <summary>The farmers' market food instruments still waiting for a signature.</summary>
        Public Shared Function GetAllDelayedSignatureFarmersMarketFoodInstruments() As List(Of FarmersMarketFoodInstrument)
            Return DataServicesFactory.GetFoodDataService().GetAllDelayedSignatureFarmersMarketFoodInstruments()
        End Function

        ''' <summary>The manual food instrument templates.</summary>
        Public Shared Function GetManualTemplateTypes() As List(Of ManualTemplate)
            Return DataServicesFactory.GetFoodDataService().GetManualTemplateTypes()
        End Function

        ''' <summary>The standard food packages.</summary>
        Public Shared Function GetStandardPackageTypes() As List(Of ManualTemplate)
            Return DataServicesFactory.GetFoodDataService().GetStandardPackageTypes()
        End Function

        ''' <summary>The proration of the first month's benefits for the issuance day.</summary>
        Public Shared Function GetFirstMonthBenefitProration(IssuanceDay As Integer) As ProrationRule
            Return DataServicesFactory.GetFoodDataService().GetFirstMonthBenefitProration(IssuanceDay)
        End Function

        ''' <summary>The food instrument's details.</summary>
        Public Shared Function GetFoodInstrumentDetails(FoodInstrumentID As Integer) As List(Of FoodInstrumentDetail)
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentDetails(FoodInstrumentID)
        End Function

        ''' <summary>The product the food subcategory belongs to.</summary>
        Public Shared Function GetProductbyFoodSubcategoryID(FoodSubcategoryID As Integer) As Product
            Return DataServicesFactory.GetFoodDataService().GetProductbyFoodSubcategoryID(FoodSubcategoryID)
        End Function

        ''' <summary>How many food instruments of the month expired unredeemed.</summary>
        Public Shared Function GetTotalFoodInstrumentsExpired(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer
            Return DataServicesFactory.GetFoodDataService().GetTotalFoodInstrumentsExpired(ParticipationMonthID, StateAgencyID)
        End Function

        ''' <summary>How many food instruments of the month were redeemed.</summary>
        Public Shared Function GetTotalFoodInstrumentsRedeemed(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer
            Return DataServicesFactory.GetFoodDataService().GetTotalFoodInstrumentsRedeemed(ParticipationMonthID, StateAgencyID)
        End Function

        ''' <summary>How many food instruments of the month were voided.</summary>
        Public Shared Function GetTotalFoodInstrumentsVoided(ParticipationMonthID As Integer, StateAgencyID As Integer) As Integer
            Return DataServicesFactory.GetFoodDataService().GetTotalFoodInstrumentsVoided(ParticipationMonthID, StateAgencyID)
        End Function

        ''' <summary>The amount paid for the month's redeemed food instruments.</summary>
        Public Shared Function CalculateTotalFIRedemptionPaidAmount(ParticipationMonthID As Integer, StateAgencyID As Integer) As Decimal
            Return DataServicesFactory.GetFoodDataService().CalculateTotalFIRedemptionPaidAmount(ParticipationMonthID, StateAgencyID)
        End Function

        ''' <summary>The farmers' market season the clinic is in today; Nothing when none.</summary>
        Public Shared Function DetermineIfClinicIsInAFarmersMarketSeason(ClinicID As Integer) As FarmersMarketSeason
            Return DataServicesFactory.GetFoodDataService().DetermineIfClinicIsInAFarmersMarketSeason(ClinicID)
        End Function

        ''' <summary>The state's farmers' market eligibility for this year.</summary>
        Public Shared Function GetFarmersMarketStateEligibilityforCurrentYear() As FarmersMarketStateEligibility
            Return DataServicesFactory.GetFoodDataService().GetFarmersMarketStateEligibilityforCurrentYear()
        End Function

        ''' <summary>The farmers' market funds issued so far.</summary>
        Public Shared Function GetFarmersMarketFundsUsed(Clinic As Integer, LocalAgencyID As Integer, StateAgencyID As Integer) As Decimal
            Return DataServicesFactory.GetFoodDataService().GetFarmersMarketFundsUsed(Clinic, LocalAgencyID, StateAgencyID)
        End Function

        ''' <summary>The family's current food instrument participations.</summary>
        Public Shared Function GetCurrentFoodInstrumentParticipations(FamilyID As Integer) As List(Of Participation)
            Return DataServicesFactory.GetFoodDataService().GetCurrentFoodInstrumentParticipations(FamilyID)
        End Function

        ''' <summary>The family's current farmers' market participations.</summary>
        Public Shared Function GetCurrentFarmersMarketFoodInstrumentParticipations(FamilyID As Integer) As List(Of FarmersMarketParticipation)
            Return DataServicesFactory.GetFoodDataService().GetCurrentFarmersMarketFoodInstrumentParticipations(FamilyID)
        End Function

        ''' <summary>The void record of the food instrument; Nothing when not voided.</summary>
        Public Shared Function GetFoodInstrumentVoid(FoodInstrumentID As Integer) As FoodInstrumentVoid
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentVoid(FoodInstrumentID)
        End Function

        ''' <summary>The food instruments of the serial number range in the creation status.</summary>
        Public Shared Function GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber As Long, EndingSerialNumber As Long, FICreationStatusID As Integer, IsOnline As Boolean?) As List(Of FoodInstrument)
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber, EndingSerialNumber, FICreationStatusID, IsOnline)
        End Function

        ''' <summary>Saves the food instruments.</summary>
        Public Shared Function SaveOrUpdateFoodInstrumentsList(FoodInstruments As List(Of FoodInstrument)) As Boolean
            Return DataServicesFactory.GetFoodDataService().SaveOrUpdateFoodInstrumentsList(FoodInstruments)
        End Function

        ''' <summary>Sets the range's food instruments back to pending.</summary>
        Public Shared Function UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber As Long, EndingSerialNumber As Long) As Boolean
            Return DataServicesFactory.GetFoodDataService().UpdateFoodInstrumentFICreationStatustoPending(StartingSerialNumber, EndingSerialNumber)
        End Function

        ''' <summary>The food instruments issued to the family, without those voided unless IncludeVoided.</summary>
        Public Shared Function GetFoodInstrumentsByFamily(FamilyID As Integer, IncludeVoided As Boolean) As List(Of FoodInstrument)
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentsByFamily(FamilyID, IncludeVoided)
        End Function

        ''' <summary>Voids the food instruments.</summary>
        Public Shared Function VoidSelectedFoodInstruments(ClinicID As Integer, FoodInstrumentIDs As List(Of Integer), VoidReason As Integer, VoidDate As Date) As Boolean
            Return DataServicesFactory.GetFoodDataService().VoidSelectedFoodInstruments(ClinicID, FoodInstrumentIDs, VoidReason, VoidDate)
        End Function

        ''' <summary>Voids the farmers' market food instruments.</summary>
        Public Shared Function VoidSelectedFarmersMarketFoodInstruments(FoodInstrumentIDs As List(Of Integer), Criteria As Integer, VoidDate As Date, PrintNew As Boolean) As Boolean
            Return DataServicesFactory.GetFoodDataService().VoidSelectedFarmersMarketFoodInstruments(FoodInstrumentIDs, Criteria, VoidDate, PrintNew)
        End Function

        ''' <summary>Of the food instruments, those whose EBT issuance failed before.</summary>
        Public Shared Function DeterminePreviousEBTIssuanceFailures(FoodInstrumentIDs As List(Of Integer)) As List(Of Integer)
            Return DataServicesFactory.GetFoodDataService().DeterminePreviousEBTIssuanceFailures(FoodInstrumentIDs)
        End Function

        ''' <summary>
        ''' Records the signature taken for the food instruments: they are no longer waiting for one,
        ''' and the participations that waited for it are counted.
        ''' </summary>
        Public Shared Function SignFoodInstruments(SignatureID As Integer, FoodInstruments As IEnumerable(Of FoodInstrument), Participations As IEnumerable(Of DelayedSignatureParticipation)) As Boolean
            Return DataServicesFactory.GetFoodDataService().SignFoodInstruments(SignatureID, If(FoodInstruments, Enumerable.Empty(Of FoodInstrument)()).Select(Function(fi) fi.ID).Distinct().ToList(),
                                                                               If(Participations, Enumerable.Empty(Of DelayedSignatureParticipation)()).Select(Function(p) p.WithoutEntries()).ToList())
        End Function

        ''' <summary>For each individual with delayed-signature food instruments, the individual and those food instruments.</summary>
        Public Shared Function CreateFoodInstrumentsForEachFamilyAggregation(Individuals As IEnumerable(Of Individual), Participations As IEnumerable(Of DelayedSignatureFoodInstrumentParticipation)) As List(Of Tuple(Of Individual, List(Of FoodInstrument)))
            Dim result As New List(Of Tuple(Of Individual, List(Of FoodInstrument)))
            For Each individual In If(Individuals, Enumerable.Empty(Of Individual)())
                Dim id = individual.ID
                Dim foodInstruments = Participations.Where(Function(p) p.FoodInstrument IsNot Nothing AndAlso p.DelayedSignatureParticipation IsNot Nothing AndAlso p.DelayedSignatureParticipation.IndividualID = id).
                    Select(Function(p) p.FoodInstrument).GroupBy(Function(fi) fi.ID).Select(Function(g) g.First()).ToList()
                If foodInstruments.Count > 0 Then result.Add(Tuple.Create(individual, foodInstruments))
            Next
            Return result
        End Function

        ''' <summary>Issues the individuals' food instruments to the family's EBT account, voiding first what an earlier failed issuance left.</summary>
        Public Shared Function IssueEBTBenefitsFirstCleaningUpAnyPreviousVoidErrorsForTheGivenFIs(LocationID As Integer, FamilyWicID As String, IndividualFoodInstruments As List(Of Tuple(Of Individual, List(Of FoodInstrument))), IsOffline As Boolean, RetryCount As Integer) As FoodIssuanceReturnObject
            Return DataServicesFactory.GetFoodDataService().IssueEBTFoodBenefits(LocationID, FamilyWicID, IndividualFoodInstruments.SelectMany(Function(t) t.Item2).ToList(), IsOffline, RetryCount)
        End Function

        ''' <summary>
        ''' Adds the prescribed formula (times the proration) to the aggregation of its subcategory, or as a new aggregation.
        ''' </summary>
        Public Shared Sub AddFormulaToFamilyIssuanceAggregations(Aggregations As List(Of FoodIssuanceAggregation), FirstUseDate As Date, IssueDateTime As Date, Detail As FoodPrescriptionDetail, IsOrOptionSelected As Boolean, Proration As Decimal)
            Dim quantity = CInt(Math.Floor(Detail.Quantity * Proration))
            Dim existing = Aggregations.FirstOrDefault(Function(a) TypeOf a.FoodSubCategory Is FoodSubcategory AndAlso a.FoodSubCategory.ID = Detail.FoodSubcategory.ID)
            If existing IsNot Nothing Then
                existing.Quantity += quantity
            Else
                Aggregations.Add(New FoodIssuanceAggregation With {.FoodSubCategory = Detail.FoodSubcategory, .Quantity = quantity, .IsOrOptionSelected = IsOrOptionSelected,
                                 .FoodSubCategoryDescription = Detail.FoodSubcategory.Description,
                                 .UoM = Detail.FoodSubcategory.GetUnitOfMeasureByCategoryCode()})
            End If
        End Sub

        ''' <summary>
        ''' A month's foods less the formulas the formula wizard issues on its own vouchers (each formula and its cans, in
        ''' ounces as of the month's first day to use): the aggregations of each formula give up those ounces in turn and are
        ''' left out when nothing remains; the others are the same objects, and Aggregations is left as it was.
        ''' </summary>
        Public Shared Function DeductFormulaWizardIssuance(Aggregations As IEnumerable(Of FoodIssuanceAggregation), Issued As IEnumerable(Of Tuple(Of FoodSubcategory, Integer)), FirstUseDate As Date, IssueDateTime As Date) As List(Of FoodIssuanceAggregation)
            Dim ounces = Issued.Where(Function(i) i.Item1 IsNot Nothing).GroupBy(Function(i) i.Item1.ID).ToDictionary(Function(g) g.Key, Function(g) g.Sum(Function(i) i.Item1.ConvertToOunces(i.Item2, FirstUseDate, IssueDateTime)))
            Dim result As New List(Of FoodIssuanceAggregation)
            For Each a In Aggregations
                Dim left As Decimal
                If a.FoodSubCategory Is Nothing OrElse Not ounces.TryGetValue(a.FoodSubCategory.ID, left) OrElse left <= 0 Then
                    result.Add(a)
                    Continue For
                End If
                ounces(a.FoodSubCategory.ID) = Math.Max(0D, left - a.Quantity)
                If a.Quantity > left Then result.Add(New FoodIssuanceAggregation With {.FoodSubCategory = a.FoodSubCategory, .Quantity = CInt(Math.Floor(a.Quantity - left)),
                    .AlternateFundingSourceID = a.AlternateFundingSourceID, .IsOrOptionSelected = a.IsOrOptionSelected, .FoodCategoryDescription = a.FoodCategoryDescription,
                    .FoodSubCategoryDescription = a.FoodSubCategoryDescription, .UoM = a.UoM})
            Next
            Return result
        End Function

        ''' <summary>
        ''' The foods of one issuance month: the details of each member's prescription in effect on the month's first day to
        ''' use (its pair in Prescriptions, as FoodPrescription.GetFoodPrescriptions gives them), in the first month times the
        ''' member's first-month proration (floored), summed per food subcategory and alternate funding source; foods that come
        ''' to nothing are left out.
        ''' </summary>
        Public Shared Function AggregateMonthlyFoodPrescriptions(Members As IEnumerable(Of FoodInstrumentIssuance), Prescriptions As IEnumerable(Of Tuple(Of Date, FoodPrescription)), FirstUseDate As Date, IsFirstMonth As Boolean) As List(Of FoodIssuanceAggregation)
            Dim foods As New List(Of FoodIssuanceAggregation)
            For Each member In Members
                Dim prescription = Prescriptions.Where(Function(p) p.Item1.Date = FirstUseDate.Date AndAlso p.Item2.IndividualID = member.Individual.ID).Select(Function(p) p.Item2).FirstOrDefault()
                If prescription Is Nothing Then Continue For
                Dim share As Decimal = If(IsFirstMonth AndAlso member.FirstBenefitProration IsNot Nothing, member.FirstBenefitProration.ProrationPercentage / 100D, 1D)
                For Each detail In prescription.FoodPrescriptionDetails.Where(Function(d) d.FoodSubcategory IsNot Nothing)
                    foods.Add(New FoodIssuanceAggregation(detail.FoodSubcategory, CInt(Math.Floor(detail.Quantity * share))) With {.AlternateFundingSourceID = detail.ctAlternateFundingSouceID.GetValueOrDefault()})
                Next
            Next
            Return foods.GroupBy(Function(a) Tuple.Create(a.FoodSubCategory.ID, a.AlternateFundingSourceID)).
                Select(Function(g) New FoodIssuanceAggregation(g.First().FoodSubCategory, g.Sum(Function(a) a.Quantity)) With {.AlternateFundingSourceID = g.Key.Item2}).
                Where(Function(a) a.Quantity > 0).ToList()
        End Function


        ''' <summary>
        ''' The benefits of each first day to use (Item1) aggregated, one row per food subcategory,
        ''' alternate funding source and or-option choice with the quantities summed, and the food
        ''' distribution rule applied: no row holds more than its subcategory's maximum quantity per
        ''' food instrument (the rule's, else the subcategory's own; no maximum leaves the sum).
        ''' </summary>
        Public Shared Function ApplyFoodDistributionRulesAndAggregateBenefits(Benefits As List(Of Tuple(Of Date, List(Of FoodIssuanceAggregation)))) As List(Of Tuple(Of Date, List(Of FoodIssuanceAggregation)))
            Dim result As New List(Of Tuple(Of Date, List(Of FoodIssuanceAggregation)))
            For Each benefitDate In If(Benefits, New List(Of Tuple(Of Date, List(Of FoodIssuanceAggregation)))).GroupBy(Function(b) b.Item1)
                Dim rows = benefitDate.SelectMany(Function(b) If(b.Item2, New List(Of FoodIssuanceAggregation))).Where(Function(a) a IsNot Nothing AndAlso a.FoodSubCategory IsNot Nothing).
                    GroupBy(Function(a) New With {Key a.FoodSubCategory.ID, Key a.AlternateFundingSourceID, Key a.IsOrOptionSelected}).
                    Select(Function(g)
                               Dim first = g.First()
                               Dim quantity As Integer = g.Sum(Function(a) a.Quantity)
                               Dim maximum As Decimal? = If(first.FoodSubCategory.FoodDistributionRuleMaximumQuantityPerFI?.MaximumQuantityPerFI IsNot Nothing,
                                                            first.FoodSubCategory.FoodDistributionRuleMaximumQuantityPerFI.MaximumQuantityPerFI.MaximumQuantity,
                                                            first.FoodSubCategory.MaximumQuantityPerFI)
                               If maximum.HasValue AndAlso maximum.Value > 0 AndAlso quantity > maximum.Value Then quantity = CInt(Math.Floor(maximum.Value))
                               Return New FoodIssuanceAggregation With {.FoodSubCategory = first.FoodSubCategory, .Quantity = quantity,
                                   .AlternateFundingSourceID = first.AlternateFundingSourceID, .IsOrOptionSelected = first.IsOrOptionSelected,
                                   .FoodCategoryDescription = first.FoodCategoryDescription, .FoodSubCategoryDescription = first.FoodSubCategoryDescription, .UoM = first.UoM}
                           End Function).ToList()
                result.Add(New Tuple(Of Date, List(Of FoodIssuanceAggregation))(benefitDate.Key, rows))
            Next
            Return result
        End Function
    End Class

End Namespace
