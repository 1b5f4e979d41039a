' Turns the settings page's edited values into the stored system configuration and checks a few of
' them before that happens. Validate re-runs validation on six named settings and shows the error
' summary when any of them fails. Save calls CopyValuesToModel, persists
' SystemConfiguration.Current and then clears the page's dirty flag. CopyValuesToModel writes
' every page value into that one shared configuration object. On the way it scales percentages,
' fills in zero for empty values and clears options that depend on a switch, so the write must
' happen before the object is persisted.
Imports Tormevo.Framework.Security
Imports Tormevo.Model

Partial Public Class ConfigurationSettings
    Inherits ViewModelBase
    Implements ISavable

    ''' <summary>The shell's Save: checks every validated setting; True when none is in error.</summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        ' Only these six property names are validated again here. The loop variable is inferred as
        ' String from the array literal, so each NameOf result goes to the one-argument Validate
        ' overload as text. Adding a setting to this check means adding its NameOf to this array.
        For Each _Setting In {NameOf(SecurityPermissionsGracePeriodMinutes), NameOf(PlaceCAPOrderInAdvanceDays), NameOf(MaximumNumberOfLinesAllowedPerCheck),
                              NameOf(VendorPortalApplicationSubmittedMessage), NameOf(VendorPortalAppUploadVendorForms), NameOf(VendorPortalAppInstructionUploadVendorForms)}
            ' Each call runs on its own, so all six are checked even after one fails. IsValid is
            ' read only after the loop, so the result reflects all six together and not just the
            ' last one checked.
            Validate(_Setting)
        Next
        ' The error summary shows exactly when the result is False and hides again on a later
        ' successful check. This keeps the visible summary in step with the value this method
        ' returns.
        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    ''' <summary>Copies the page's values to the system configuration and stores it.</summary>
    Public Function Save() As Boolean Implements ISavable.Save
        ' Save does not call Validate itself, so the copy works on whatever values the page holds.
        ' An empty PlaceCAPOrderInAdvanceDays would make the copy throw before anything is
        ' persisted.
        CopyValuesToModel()
        ' Persisting must come after the copy, because the copy only changes the in-memory
        ' SystemConfiguration.Current object.
        SystemConfiguration.Current.Save()
        ' The dirty flag is cleared only when both earlier steps return without an exception, so a
        ' failed copy or store leaves the page marked as changed. The method then reports True,
        ' because any failure would have left it through an exception.
        PageIsDirty = False
        Return True
    End Function

    ''' <summary>
    ''' Copies the updated system configuration values to the model system configuration.
    ''' </summary>
    Private Sub CopyValuesToModel()
        ' Every assignment below writes into the same SystemConfiguration.Current instance that
        ' Save persists. Most values are copied straight across, and the comments mark the ones
        ' that are scaled, defaulted or made conditional.
        SystemConfiguration.Current.NumberActiveVendorSurveyForAssessment = NumberActiveVendorSurveyForAssessment
        SystemConfiguration.Current.MinAgeInMonthsForIFVtoCVVInfantSubstitution = MinAgeInMonthsForIFVtoCVVInfantSubstitution
        SystemConfiguration.Current.IFVToCVVInfantSubstitutionValue = IFVtoCVVInfantSubstitutionValue
        SystemConfiguration.Current.MaxMilkSubstitutionC1 = MaxMilkSubstitutionC1
        SystemConfiguration.Current.MaxMilkSubstitutionC25 = MaxMilkSubstitutionC25
        SystemConfiguration.Current.MaxMilkSubstitutionWomen = MaxMilkSubstitutionWomen
        SystemConfiguration.Current.MaxMilkSubstitutionFP7 = MaxMilkSubstitutionFP7
        SystemConfiguration.Current.ActiveNumberOfDaysPriceSurvey = ActiveNumberOfDaysPriceSurvey
        ' The page shows this value as a whole percentage and the model stores it as a fraction.
        ' For example, 15 entered on the page is stored as 0.15. VB's / operator always divides as
        ' floating point, so 15 does not become 0.
        SystemConfiguration.Current.StatewideAveragePerUPCComparedToCategory = StatewideAveragePerUPCComparedToCategory / 100
        SystemConfiguration.Current.VendorMandatoryTrainingDueDays = VendorMandatoryTrainingDueDays
        SystemConfiguration.Current.VendorAnnualTrainingDueDays = VendorAnnualTrainingDueDays
        SystemConfiguration.Current.GeographicAreaStates = GeographicAreaStates
        SystemConfiguration.Current.EBTStateFIPSCode = EBTStateFIPSCode
        SystemConfiguration.Current.TormevoReleaseSourceLocation = TormevoReleaseSourceLocation
        SystemConfiguration.Current.CustomSpellCheckDictionaryPaths = CustomSpellCheckDictionaryPaths
        SystemConfiguration.Current.VendorOpenInvestigationMaximumDays = VendorOpenInvestigationMaximumDays
        SystemConfiguration.Current.ApplicationExpiryDays = ApplicationExpiryDays
        ' The page property and the model property have different names here, so searching for one
        ' name will not find this mapping.
        SystemConfiguration.Current.RequireHtWtWhenNotPhysicalyPresent = RequiresAnthroWhenNotPresent
        SystemConfiguration.Current.RequireBiochemical = RequiresBiochemical
        SystemConfiguration.Current.CollectLeadTest = CollectLeadTest
        SystemConfiguration.Current.RequireBioWhenNotPresent = RequiresBioWhenNotPresent
        SystemConfiguration.Current.AnthropometricCutOffDays = AnthropometricCutOffDays
        SystemConfiguration.Current.BioChemicalCutOffDays = BioChemicalCutOffDays
        SystemConfiguration.Current.IsChildHCControlRequired = IsChildHCRequired
        SystemConfiguration.Current.PendingPregnancyProof = PendingPregnancyProof
        SystemConfiguration.Current.PendingIdentityProof = PendingIdentityProof
        SystemConfiguration.Current.PendingResidencyProof = PendingResidencyProof
        SystemConfiguration.Current.PendingIncomeProof = PendingIncomeProof
        SystemConfiguration.Current.RequirePregnancyProof = RequirePregnancyProof
        SystemConfiguration.Current.RequireProofofMultipleGestation = RequiresProofOfMultipleGestation
        SystemConfiguration.Current.CheckAccountNumber = CheckAccountNumber
        SystemConfiguration.Current.CheckRoutingNumber = CheckRoutingNumber
        SystemConfiguration.Current.CheckBlockLength = CheckBlockLength
        SystemConfiguration.Current.MaximumNumberofFoodItemsAllowedPerCheck = MaximumNumberofFoodItemsAllowedPerCheck
        SystemConfiguration.Current.MaximumNumberOfLinesAllowedPerCheck = MaximumNumberOfLinesAllowedPerCheck
        SystemConfiguration.Current.NoOfDaysBeforeRecertificationStarts = NoOfDaysBeforeRecertificationStarts
        SystemConfiguration.Current.IsFMBooklets = IsFMBooklets
        SystemConfiguration.Current.IsFMChecks = IsFMChecks
        SystemConfiguration.Current.IsPeerGroupEvaluationPartialTimeFrame = IsPeerGroupEvaluationPartialTimeFrame
        SystemConfiguration.Current.IsPeerGroupEvaluationCompleteTimeFrame = IsPeerGroupEvaluationCompleteTimeFrame
        SystemConfiguration.Current.IsVoidFIAfterForcePay = IsVoidFIAfterForcePay
        SystemConfiguration.Current.MaximumNumberOfForcePayments = MaximumNumberOfForcePayments
        ' The void reason ID is stored only when voiding after force pay is switched on and a
        ' reason is selected, and every other case stores 0. For example, a flag of True with no
        ' reason selected stores 0. Because And evaluates both sides, the null test runs even when
        ' the flag is False, which is harmless here.
        If Me.IsVoidFIAfterForcePay And SelectedVoidReason IsNot Nothing Then
            SystemConfiguration.Current.ForcePayVoidReasonID = SelectedVoidReason.ID
        Else
            SystemConfiguration.Current.ForcePayVoidReasonID = 0
        End If
        SystemConfiguration.Current.IsStandardPackageSelected = IsStandardPackageSelected
        ' Selecting the standard package always stores False for the manual template, whatever the
        ' page's manual template checkbox says. The two options are therefore never stored as True
        ' together.
        If IsStandardPackageSelected Then
            SystemConfiguration.Current.IsManualTemplateSelected = False
        Else
            SystemConfiguration.Current.IsManualTemplateSelected = IsManualTemplateSelected
        End If
        SystemConfiguration.Current.ExamineFMFunds = ExamineFMFunds
        SystemConfiguration.Current.IsSuggestDefaultFormulaAmount = IsSuggestDefaultFormulaAmount
        SystemConfiguration.Current.IsMonthBasedIssuanceCycle = IsMonthBasedIssuanceCycle
        SystemConfiguration.Current.CanIncreaseFormulaMidMonth = CanIncreaseFormulaMidMonth
        SystemConfiguration.Current.FIExpiresafterDays = FIExpiresafterDays
        SystemConfiguration.Current.NumberOfDaysPriorToFDTS = NumberOfDaysPriorToFDTS
        ' When nothing is selected in these four lookups, the matching stored ID is left unchanged
        ' rather than reset. The configuration then keeps its previous value instead of getting 0.
        If Not IssuanceFrequency Is Nothing Then
            SystemConfiguration.Current.IssuanceFrequency = IssuanceFrequency.ID
        End If
        If Not NewApplicantPriceAcceptanceMethod Is Nothing Then
            SystemConfiguration.Current.NewApplicantPriceAcceptanceMethodId = NewApplicantPriceAcceptanceMethod.ID
        End If
        If Not ViolationReviewPeriodDefinition Is Nothing Then
            SystemConfiguration.Current.ViolationReviewPeriodDefinitionId = ViolationReviewPeriodDefinition.ID
        End If
        If Not MultipleDisqualificationsImplementation Is Nothing Then
            SystemConfiguration.Current.MultipleDisqualificationsImplementationId = MultipleDisqualificationsImplementation.ID
        End If
        SystemConfiguration.Current.BankingProvider = BankingProvider
        SystemConfiguration.Current.VendorSlotUsage = VendorSlotUsage
        SystemConfiguration.Current.VendorPortalAppInstructionUploadVendorForms = VendorPortalAppInstructionUploadVendorForms
        SystemConfiguration.Current.VendorPortalAppUploadVendorForms = VendorPortalAppUploadVendorForms
        SystemConfiguration.Current.UtilizeAttestation = UtilizeAttestation
        SystemConfiguration.Current.OverPayDaysDue = OverPayDaysDue
        SystemConfiguration.Current.IsDedicatedAbove50PctPeerGroup = IsDedicatedAbove50PctPeerGroup
        ' The two peer group IDs exclude each other. When the dedicated-above-50% option is on,
        ' only the dedicated ID is set and the hidden MAR ID becomes 0. When it is off, the
        ' reverse happens. A missing selection on the active side also stores 0.
        If Me.IsDedicatedAbove50PctPeerGroup Then
            SystemConfiguration.Current.DedicatedAbove50PctPeerGroupID = If(SelectedPeerGroup Is Nothing, 0, SelectedPeerGroup.ID)
            SystemConfiguration.Current.HiddenMARPeerGroupID = 0
        Else
            SystemConfiguration.Current.DedicatedAbove50PctPeerGroupID = 0
            SystemConfiguration.Current.HiddenMARPeerGroupID = If(SelectedMARPeerGroup Is Nothing, 0, SelectedMARPeerGroup.ID)
        End If
        SystemConfiguration.Current.IsPriceSurveyNTEVisible = IsPriceSurveyNTEVisible
        ' An empty nullable interval is stored as 0, and any other value is converted to Integer.
        SystemConfiguration.Current.VendorExpirationYearInterval = If(VendorExpirationyearInterval.HasValue, CType(VendorExpirationyearInterval, Integer), 0)
        SystemConfiguration.Current.PriceSurveyEffectiveDateMaxDaysInFuture = PriceSurveyEffectiveDateMaxDaysInFuture
        SystemConfiguration.Current.RoutineMonitoringVisitReviewPeriods = RoutineMonitoringVisitReviewPeriods
        SystemConfiguration.Current.RoutineMonitoringVisitReviewLength = RoutineMonitoringVisitReviewLength
        SystemConfiguration.Current.MinimumWaitDaysToResubmitPriceSurvey = MinimumWaitDaysToResubmitPriceSurvey
        SystemConfiguration.Current.MaximumDaysGracePriceSurveyResubmissionAllowed = MaximumDaysGracePriceSurveyResubmissionAllowed
        SystemConfiguration.Current.PriceSurveyResubmissionsAllowed = PriceSurveyResubmissionsAllowed
        SystemConfiguration.Current.CanIssueFromFormulaWarehouse = CanIssueFromFormulaWarehouse
        ' These two values are read from the backing fields rather than through their properties,
        ' so any logic in those properties' getters is bypassed here.
        SystemConfiguration.Current.MedicalDocumentationDurationInMonths = Me.m_MedicalDocumentationDurationInMonths
        SystemConfiguration.Current.MaxMedicalDocumentationDurationInMonths = Me.m_MaxMedicalDocumentationDurationInMonths
        ' This line reads .Value directly, with no fallback. An empty value therefore throws
        ' InvalidOperationException and stops the whole copy. This is one of the six settings that
        ' Validate checks.
        SystemConfiguration.Current.PlaceCAPOrderInAdvanceDays = PlaceCAPOrderInAdvanceDays.Value
        SystemConfiguration.Current.AllowAlternateFunding = AllowAlternateFunding
        SystemConfiguration.Current.AllowAdditionalFormula = AllowAdditionalFormula
        SystemConfiguration.Current.ImmunizationIntegrated = ImmunizationIntegrated
        SystemConfiguration.Current.Probationable = Probationable
        SystemConfiguration.Current.FirstProbationAlertDays = FirstProbationAlertDays
        SystemConfiguration.Current.SecondProbationAlertDays = SecondProbationAlertDays
        SystemConfiguration.Current.ProbationEndDays = ProbationEndDays
        SystemConfiguration.Current.PastWICSaleInMonth = PastWICSaleInMonth
        ' Percentage settings in this group are stored exactly as entered, without the division by
        ' 100 used for the target and threshold percentages further down.
        SystemConfiguration.Current.PercentUsedforPunitiveAmount = PercentUsedforPunitiveAmount
        SystemConfiguration.Current.MaxAmountPerInvestigation = MaxAmountPerInvestigation
        SystemConfiguration.Current.MaxAmountPerViolation = MaxAmountPerViolation
        SystemConfiguration.Current.MaxPercentCMPIncrease = MaxPercentCMPIncrease
        SystemConfiguration.Current.MaxPercentCMPReduction = MaxPercentCMPReduction
        SystemConfiguration.Current.IsSanctionPoints = IsSanctionPoints
        SystemConfiguration.Current.ReviewPeriodMonths = ReviewPeriodMonths
        SystemConfiguration.Current.StateFipsCode = StateFipsCode
        SystemConfiguration.Current.OnlineNutritionEducationLink = OnlineNutritionEducationLink
        SystemConfiguration.Current.WICHealthGUID = WICHealthGUID
        SystemConfiguration.Current.ProgramCharacteristicsStatus = ProgramCharacteristicsStatus
        SystemConfiguration.Current.ProgramCharacteristicsYear = ProgramCharacteristicsYear
        SystemConfiguration.Current.SanctionPointDisqualificationThreshold = SanctionPointDisqualificationThreshold
        SystemConfiguration.Current.SanctionPointLifetimeDays = SanctionPointLifetimeDays
        ' Days to appeal are clamped from below. For example, with a lower limit of 10, an entered
        ' 5 is stored as 10, while 10 or 25 are stored unchanged. No upper limit is applied here.
        If NumberOfDaysToAppeal < numberOfDaysToAppealLowerLimit Then
            SystemConfiguration.Current.NumberOfDaysToAppeal = numberOfDaysToAppealLowerLimit
        Else
            SystemConfiguration.Current.NumberOfDaysToAppeal = NumberOfDaysToAppeal
        End If
        SystemConfiguration.Current.ContractExpirationExpiresViolations = ContractExpirationExpiresViolations
        SystemConfiguration.Current.ApplyPeerGroupDelay = ApplyPeerGroupDelay
        SystemConfiguration.Current.MinimumPeerGroupDays = MinimumPeerGroupDays
        SystemConfiguration.Current.RequiredUpperCase = RequiredUpperCase
        SystemConfiguration.Current.IsImmunizationConsentRequired = IsImmunizationConsentRequired
        SystemConfiguration.Current.DefaultSenderEmailAddress = DefaultSenderEmailAddress
        ' The page's IsUPCLevelPriceSurvey value is stored under the model's
        ' IsSubcategoryLevelPriceSurvey, so the names do not match across this assignment.
        SystemConfiguration.Current.IsSubcategoryLevelPriceSurvey = IsUPCLevelPriceSurvey
        SystemConfiguration.Current.IsNonWicAppointmentType = IsNonWicAppointmentType
        SystemConfiguration.Current.EnablePendingList = EnablePendingList
        SystemConfiguration.Current.DuplicateAppointmentsRestrictionNumberOfDays = DuplicateAppointmentsRestrictionNumberOfDays
        SystemConfiguration.Current.NextPossibleAppointmentStartDateOffset = NextPossibleAppointmentStartDateOffset
        SystemConfiguration.Current.NextPossibleAppointmentEndDateOffset = NextPossibleAppointmentEndDateOffset
        SystemConfiguration.Current.MaximumAppointmentSearchInDays = MaximumAppointmentSearchInDays
        SystemConfiguration.Current.ClinicDashboardRefreshSeconds = ClinicDashboardRefreshSeconds
        ' These five target percentages are entered as whole numbers and stored as fractions. For
        ' example, 70 becomes 0.7.
        SystemConfiguration.Current.TargetFoodExpensePercent = TargetFoodExpensePercent / 100
        SystemConfiguration.Current.TargetNsaAdminPercent = TargetNsaAdminPercent / 100
        SystemConfiguration.Current.TargetNsaBreastfeedingPercent = TargetNsaBreastfeedingPercent / 100
        SystemConfiguration.Current.TargetNsaNutEdPercent = TargetNsaNutEdPercent / 100
        SystemConfiguration.Current.TargetStateToFederalParticipantCostPercent = TargetStateToFederalParticipantCostPercent / 100
        SystemConfiguration.Current.NsaBreakout = NsaBreakout
        SystemConfiguration.Current.CaseloadAllocateDirectToClinic = CaseloadAllocateDirectToClinic
        ' The caseload thresholds and multipliers are also divided by 100. For example, an entered
        ' high multiplier of 110 is stored as 1.1.
        SystemConfiguration.Current.NCCaseloadCalculationLowThreshold = NCCaseloadCalculationLowThreshold / 100
        SystemConfiguration.Current.NCCaseloadCalculationHighThreshold = NCCaseloadCalculationHighThreshold / 100
        SystemConfiguration.Current.NCCaseloadCalculationLowMultiplier = NCCaseloadCalculationLowMultiplier / 100
        SystemConfiguration.Current.NCCaseloadCalculationHighMultiplier = NCCaseloadCalculationHighMultiplier / 100
        SystemConfiguration.Current.IsIgnoreJun30 = IsIgnoreJun30
        ' This minimum matching percentage is converted from a whole number to a fraction the same
        ' way as the targets above.
        SystemConfiguration.Current.MinStateMatchingFMAdminPercent = MinStateMatchingFMAdminPercent / 100
        SystemConfiguration.Current.StateAccountingFinanceFromEmailAddress = StateAccountingFinanceFromEmailAddress
        SystemConfiguration.Current.StateAccountingFinanceToEmailAddress = StateAccountingFinanceToEmailAddress
        SystemConfiguration.Current.AidtoCountiesSupportFromEmailAddress = AidtoCountiesSupportFromEmailAddress
        SystemConfiguration.Current.AidtoCountiesSupportToEmailAddress = AidtoCountiesSupportToEmailAddress
        SystemConfiguration.Current.UseRegionalArea = UseRegionalArea
        ' The regional area name is kept only while regional areas are used. Turning the option
        ' off stores String.Empty, so an old name does not linger in the configuration.
        If Me.UseRegionalArea Then
            SystemConfiguration.Current.RegionalAreaName = RegionalAreaName
        Else
            SystemConfiguration.Current.RegionalAreaName = String.Empty
        End If
        SystemConfiguration.Current.ContractExpiresInDays = ContractExpiresInDays
        SystemConfiguration.Current.HighRiskExpirationDays = HighRiskExpirationDays
        SystemConfiguration.Current.RequireSourceOfDrinkingWater = RequireSourceOfDrinkingWater
        SystemConfiguration.Current.RequireVendorConflictOfInterest = RequireVendorConflictOfInterest
        SystemConfiguration.Current.RequireEmployeeConflictOfInterest = RequireEmployeeConflictOfInterest
        SystemConfiguration.Current.RequireSourceOfInformationForWIC = RequireSourceOfInformationForWIC
        SystemConfiguration.Current.AssignHighRisks = AssignHighRisks
        SystemConfiguration.Current.View2to20GrowthCharts = View2to20GrowthCharts
        ' The standard and exception percentages in this block are copied without scaling, unlike
        ' the target percentages above.
        SystemConfiguration.Current.FoodExceptionPercentage = FoodExceptionPercentage
        SystemConfiguration.Current.FoodStandardPercentage = FoodStandardPercentage
        SystemConfiguration.Current.NSAStandardPercentage = NSAStandardPercentage
        SystemConfiguration.Current.NSAExceptionPercentage = NSAExceptionPercentage
        SystemConfiguration.Current.FMFoodStandardPercentage = FMFoodStandardPercentage
        SystemConfiguration.Current.FMFoodExceptionPercentage = FMFoodExceptionPercentage
        SystemConfiguration.Current.FMAdminExceptionPercentage = FMAdminExceptionPercentage
        SystemConfiguration.Current.FMAdminStandardPercentage = FMAdminStandardPercentage
        SystemConfiguration.Current.NSA2MIS = NSA2MIS
        SystemConfiguration.Current.NSA2NSA = NSA2NSA
        SystemConfiguration.Current.FinancialDayOfMonth = FinancialDayOfMonth
        SystemConfiguration.Current.MaxTrainingEventParticipantsPerVendor = MaxTrainingEventParticipantsPerVendor
        SystemConfiguration.Current.DetectDoranScales = DetectDoranScales
        SystemConfiguration.Current.DetectSecaFlash101 = DetectSecaFlash101
        SystemConfiguration.Current.DetectHealthOMeter = DetectHealthOMeter
        SystemConfiguration.Current.NSAThreshold = NSAThreshold
        SystemConfiguration.Current.FoodBasketAnalysisMinimumDaysRequired = FoodBasketAnalysisMinimumDaysRequired
        SystemConfiguration.Current.FoodBasketAnalysisMaximumDaysToAnalyze = FoodBasketAnalysisMaximumDaysToAnalyze
        SystemConfiguration.Current.FoodThreshold = FoodThreshold
        SystemConfiguration.Current.IsMidmonthInvoice = IsMidmonthInvoice
        SystemConfiguration.Current.WeeksGestationPreTermCutoff = WeeksGestationPreTermCutoff
        SystemConfiguration.Current.WeeksGestationFullTerm = WeeksGestationFullTerm
        SystemConfiguration.Current.AlertBloodworkDueDate = AlertBloodworkDueDate
        SystemConfiguration.Current.SelectedSigPadType = SelectedSigPadType
        SystemConfiguration.Current.IsSSNVisible = IsSSNVisible
        SystemConfiguration.Current.IsMilitaryStatusVisible = IsMilitaryStatusVisible
        SystemConfiguration.Current.AllowBreastPumpIssuanceForPregnantWomen = AllowBreastPumpIssuanceForPregnantWomen
        SystemConfiguration.Current.ShowActiveRecords = Me.ShowActiveRecords
        SystemConfiguration.Current.AllowPeerCounselingPregnantWomen = AllowPeerCounselingPregnantWomen
        SystemConfiguration.Current.DaysInAdvance = DaysInAdvance
        SystemConfiguration.Current.EmailDaysInAdvance = EmailDaysInAdvance
        ' Blank text is stored as 0. Any other text goes through CInt, which throws for text that
        ' is not numeric. IIf evaluates both branches, but neither branch has side effects.
        SystemConfiguration.Current.SMSDaysInAdvance = CInt(IIf(SMSDaysInAdvance = "", 0, SMSDaysInAdvance))
        SystemConfiguration.Current.EMailFromAddress = EMailFromAddress
        SystemConfiguration.Current.InitialCertificationFileName = InitialCertificationFileName
        SystemConfiguration.Current.MissedInitialCertificationFileName = MissedInitialCertificationFileName
        SystemConfiguration.Current.NutritionEducationFileName = NutritionEducationFileName
        SystemConfiguration.Current.MissedNutritionEducationFileName = MissedNutritionEducationFileName
        SystemConfiguration.Current.StateFileName = StateFileName
        SystemConfiguration.Current.ResultsFileName = ResultsFileName
        SystemConfiguration.Current.SMTPIPaddress = SMTPIPaddress
        SystemConfiguration.Current.PortNumber = PortNumber
        SystemConfiguration.Current.WebProxyAddress = WebProxyAddress
        SystemConfiguration.Current.WebProxyPortNumber = WebProxyPortNumber
        SystemConfiguration.Current.RequireApprovalForUserRoleAssignmentProcess = RequireApprovalForUserRoleAssignmentProcess
        SystemConfiguration.Current.AutomatedWICStaffRoleFTEDataload = AutomatedWICStaffRoleFTEDataload
        ' With external authentication off, internal authentication is always stored as True,
        ' whatever the checkbox says. The user's choice is honored only when external
        ' authentication is on.
        If Not PerformExternalAuthentication Then
            SystemConfiguration.Current.AllowInternalAuthentication = True
        Else
            SystemConfiguration.Current.AllowInternalAuthentication = AllowInternalAuthentication
        End If
        ' An empty grace period is stored as 0. This setting is also one of the six checked by
        ' Validate.
        SystemConfiguration.Current.SecurityPermissionsGracePeriodMinutes = If(SecurityPermissionsGracePeriodMinutes.HasValue, SecurityPermissionsGracePeriodMinutes.Value, 0)
        SystemConfiguration.Current.CustomSpellCheckDictionaryPaths = CustomSpellCheckDictionaryPaths
        SystemConfiguration.Current.SystemTitle = SystemTitle
        SystemConfiguration.Current.IsEBTEnabled = Me.IsEBTEnabled
        SystemConfiguration.Current.IsFullyEBT = Me.IsFullyEBT
        SystemConfiguration.Current.IsCalculateNTEforFIType = Me.IsCalculateNTEforFIType
        SystemConfiguration.Current.PurchasesCount = Me.PurchasesCount
        SystemConfiguration.Current.CardIssuancesCount = Me.CardIssuancesCount
        ' Both nullable system IDs are narrowed to Short, and an empty value stores 0. CType
        ' throws an overflow exception for a value outside the Short range.
        SystemConfiguration.Current.WICEBTSystemID = If(WICEBTSystemID.HasValue, CType(WICEBTSystemID, Short), CType(0, Short))
        SystemConfiguration.Current.WICMISSystemID = If(WICMISSystemID.HasValue, CType(WICMISSystemID, Short), CType(0, Short))
        SystemConfiguration.Current.MessageVersion = If(MessageVersion Is Nothing, Nothing, MessageVersion)
        SystemConfiguration.Current.EbtAuthenticationTimeout = EbtAuthenticationTimeout
        SystemConfiguration.Current.EbtCardNumberLength = EbtCardNumberLength
        SystemConfiguration.Current.EbtCardIssuerIdentificationNumbers = EbtCardIssuerIdentificationNumbers
        SystemConfiguration.Current.MaximmumNoOfAppointmentCancellatationAllowedForParticipants = MaximmumNoOfAppointmentCancellatationAllowedForParticipants
        SystemConfiguration.Current.MaximmumNoOfAppointmentRescheduleAllowedForParticipants = MaximmumNoOfAppointmentRescheduleAllowedForParticipants
        SystemConfiguration.Current.PrivacyPolicyLink = PrivacyPolicyLink
        SystemConfiguration.Current.TermOfUseLink = TermOfUseLink
        SystemConfiguration.Current.NonDiscriminationLink = NonDiscriminationLink
        SystemConfiguration.Current.EEOLink = EEOLink
        SystemConfiguration.Current.ENELink = ENELink
        SystemConfiguration.Current.VendorGuidanceLink = VendorGuidanceLink
        SystemConfiguration.Current.TelehealthNortariaRegisterLink = TelehealthNortariaRegisterLink
        SystemConfiguration.Current.MonitoringPercent = MonitoringPercent
        SystemConfiguration.Current.SelectedDay = SelectedDay
        SystemConfiguration.Current.SelectedMonth = SelectedMonth
        SystemConfiguration.Current.EnvironmentalHealthLabExecutionDay = EnvironmentalHealthLabExecutionDay
        SystemConfiguration.Current.IncludeActualInGrossObligationEstimate = IncludeActualInGrossObligationEstimate
        SystemConfiguration.Current.AllocatetoFood = AllocatetoFood
        SystemConfiguration.Current.AllocatetoNSA = AllocatetoNSA
        SystemConfiguration.Current.AllowDuplicateIndividualLinking = AllowDuplicateIndividualLinking
        SystemConfiguration.Current.AllowLocalHolidays = AllowLocalHolidays
        ' Only the exact, case-sensitive text "1/4th Proration" maps to ID 1. Any other text,
        ' including Nothing, maps to 2.
        SystemConfiguration.Current.ProrationTypeID = If(String.Equals(Me.ProrationType, "1/4th Proration"), 1, 2)
        SystemConfiguration.Current.PhalconIntegrated = PhalconIntegrated
        ' The update stamp records the logged-in user's name and the current time from
        ' TormevoDateTime.
        SystemConfiguration.Current.LastUpdatedByUser = AppUser.LoggedInUser.UserName
        SystemConfiguration.Current.LastUpdatedDate = TormevoDateTime.Now
        SystemConfiguration.Current.UtilizeEndofTheMonthForCertEndDate = UtilizeEndofTheMonthForCertEndDate
        ' The audit text is built from the values just stored in the configuration, so the page
        ' shows exactly what will be persisted. ControlChars.CrLf splits it into two lines, one
        ' for the user and one for the time.
        Me.AuditInformation = String.Format("Last Updated By: {0}" & ControlChars.CrLf & "Last Updated On: {1}",
                                            SystemConfiguration.Current.LastUpdatedByUser,
                                            SystemConfiguration.Current.LastUpdatedDate)
        SystemConfiguration.Current.IsYearInterval = IsYearInterval
        SystemConfiguration.Current.VendorContractEndDate = VendorContractEndDate
        SystemConfiguration.Current.IsPerctRecordCount = IsPerctRecordCount
        SystemConfiguration.Current.PercentHighRisk = PercentHighRisk
        SystemConfiguration.Current.IsExemptSpecialorMedicalFood = IsExemptSpecialorMedicalFood
        SystemConfiguration.Current.PregnantWoman = PregnantWoman
        SystemConfiguration.Current.BreastfeedingWoman = BreastfeedingWoman
        SystemConfiguration.Current.NonBreastfeedingWoman = NonBreastfeedingWoman
        SystemConfiguration.Current.Infant = Infant
        SystemConfiguration.Current.Child = Child
        SystemConfiguration.Current.VendorReauthorizeDaysThreshold = VendorReauthorizeDaysThreshold
        SystemConfiguration.Current.VendorDisqualificationDaysEndingThreshold = VendorDisqualificationDaysEndingThreshold
        SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies = RestrictVendorManagementToLocalAgencies
        ' These FM values come from members that keep their control-style names and are stored as
        ' they are, without any conversion.
        SystemConfiguration.Current.UtilizeFM = chkUtilizeFM
        SystemConfiguration.Current.FMType_Farmer = chkFMType_Farmer
        SystemConfiguration.Current.FMType_Market = chkFMType_Market
        SystemConfiguration.Current.FMType_RoadsideStand = chkFMType_RoadsideStand
        ' The year-interval and end-date choices are stored side by side, together with both the
        ' interval and the date. This method does not clear the value that belongs to the
        ' unselected option.
        SystemConfiguration.Current.FMEndDateTypeSelection_YearInterval = rbFMEndDateTypeSelection_YearInterval
        SystemConfiguration.Current.FMExpirationyearInterval = txtFMExpirationyearInterval
        SystemConfiguration.Current.FMEndDateTypeSelection_EndDate = rbFMEndDateTypeSelection_EndDate
        SystemConfiguration.Current.FMContractEndDate = dpFMContractEndDate
        SystemConfiguration.Current.FMIssuanceMethod_Booklets = rbFMIssuanceMethod_Booklets
        SystemConfiguration.Current.FMIssuanceMethod_Checks = rbFMIssuanceMethod_Checks
        SystemConfiguration.Current.FMCheckAccountNumber = FMCheckAccountNumber
        SystemConfiguration.Current.FMCheckRoutingNumber = FMCheckRoutingNumber
        SystemConfiguration.Current.FMExpiresafterDays = FMExpiresafterDays
        SystemConfiguration.Current.PriceSurveyResubmissionMonths = PriceSurveyResubmissionMonths
        SystemConfiguration.Current.BatchProcessFailureRecipient = BatchProcessFailureRecipient
        SystemConfiguration.Current.ComplianceBuyRedeemedSearchMonths = ComplianceBuyRedeemedSearchMonths
        SystemConfiguration.Current.IsMasterCalendarSlotPurgeEnabled = IsMasterCalendarSlotPurgeEnabled
        SystemConfiguration.Current.MasterCalendarSlotPurgeDays = MasterCalendarSlotPurgeDays
        SystemConfiguration.Current.VendorPortalPriceSurveyDisabled = VendorPortalPriceSurveyDisabled
        SystemConfiguration.Current.VendorPortalApplicationSubmittedMessage = VendorPortalApplicationSubmittedMessage
        SystemConfiguration.Current.NumberOfDaysToReopenAMonitoringVisit = NumberOfDaysToReopenAMonitoringVisit
        SystemConfiguration.Current.NumberOfDaysToReopenAnInventorySurvey = NumberOfDaysToReopenAnInventorySurvey
        ' The EBT offset and maximum ACH amount are copied through Me with no conversion.
        SystemConfiguration.Current.EBTDateTimeOffset = Me.EBTDateTimeOffset
        SystemConfiguration.Current.EBTMaximumACHAmount = Me.EBTMaximumACHAmount
        SystemConfiguration.Current.NoOfMinutesBeforeApptToActivateVideoLink = NoOfMinutesBeforeApptToActivateVideoLink
        SystemConfiguration.Current.NoOfDaysAfterApptToRemoveTelehealthData = NoOfDaysAfterApptToRemoveTelehealthData
        SystemConfiguration.Current.NoOfDaysAfterApptToRemoveTelehealthDocuments = NoOfDaysAfterApptToRemoveTelehealthDocuments
        ' The copy ends with the FM EBT settings. Nothing is persisted until Save calls
        ' SystemConfiguration.Current.Save after this method returns.
        SystemConfiguration.Current.IsFMEBT = IsFMEBT
        SystemConfiguration.Current.FMEBTNumLength = FMEBTNumLength
        SystemConfiguration.Current.FMEBTIssuerID = FMEBTIssuerID
    End Sub
End Class
