' Copies the current system configuration record, Tormevo.Model.SystemConfiguration.Current, into
' the bindable properties of the configuration screen, and defines a few of those properties.
' LoadData reads each stored value and scales stored fractions to percentages for display. It
' resolves stored IDs against lookup lists from ConfigurationVM and fills in defaults where a
' value is missing. It then builds the month, weekday and holiday lists and subscribes to holiday
' date updates. The shown setters mark the page dirty and raise change notification only when the
' value actually changes. LoadData also reads PeerGroups, PeerGroupsWithMAR,
' PerformExternalAuthentication and m_DisplayYear without setting them, so those must hold their
' values before it runs.
Imports System.Collections.ObjectModel

Partial Public Class ConfigurationSettings
    Inherits ViewModelBase

    ''' <summary>
    ''' Pulls every setting from the shared current configuration into this view model. Some values
    ''' go through property setters and others are written straight to backing fields. The method
    ''' ends by loading the holiday-related lists and subscribing to holiday updates. Running it
    ''' again rereads the model, and setters like FMEBTIssuerID's then react only to values that
    ''' differ from what the view model already holds.
    ''' </summary>
    Public Sub LoadData()
        ' Each line reads Tormevo.Model.SystemConfiguration.Current again instead of caching it,
        ' so every value comes from whatever object that property returns at the time. Values are
        ' copied unchanged unless the line scales, maps or defaults them.
        NumberActiveVendorSurveyForAssessment = Tormevo.Model.SystemConfiguration.Current.NumberActiveVendorSurveyForAssessment
        ActiveNumberOfDaysPriceSurvey = Tormevo.Model.SystemConfiguration.Current.ActiveNumberOfDaysPriceSurvey
        ' The model stores this as a fraction and the screen shows a percentage, so it is
        ' multiplied by 100; a stored 0.15 is shown as 15.
        StatewideAveragePerUPCComparedToCategory = Tormevo.Model.SystemConfiguration.Current.StatewideAveragePerUPCComparedToCategory * 100
        VendorMandatoryTrainingDueDays = Tormevo.Model.SystemConfiguration.Current.VendorMandatoryTrainingDueDays
        VendorAnnualTrainingDueDays = Tormevo.Model.SystemConfiguration.Current.VendorAnnualTrainingDueDays
        GeographicAreaStates = Tormevo.Model.SystemConfiguration.Current.GeographicAreaStates
        EBTStateFIPSCode = Tormevo.Model.SystemConfiguration.Current.EBTStateFIPSCode
        ' Fallback text and placeholder date for the audit line. They stay in use when the model
        ' has no last user or no last update date.
        Dim lastUpdateUser As String = "Unknown"
        Dim lastUpdateDt As New DateTime(1900, 1, 1)
        ' An empty string counts the same as Nothing here, so a blank stored user still shows the
        ' fallback "Unknown".
        If Not String.IsNullOrEmpty(Tormevo.Model.SystemConfiguration.Current.LastUpdatedByUser) Then
            lastUpdateUser = Tormevo.Model.SystemConfiguration.Current.LastUpdatedByUser
        End If
        ' LastUpdatedDate is nullable, and only a stored value replaces the placeholder date.
        If Tormevo.Model.SystemConfiguration.Current.LastUpdatedDate.HasValue Then
            lastUpdateDt = Tormevo.Model.SystemConfiguration.Current.LastUpdatedDate.Value
        End If
        ' Written to the backing field, so no property setter runs for the audit text. The two
        ' parts are joined by a line break, and the date is formatted with the current culture's
        ' default DateTime format.
        Me.m_AuditInformation = String.Format("Last Updated By: {0}" & vbCrLf & "Last Updated On: {1}", lastUpdateUser, lastUpdateDt)
        VendorOpenInvestigationMaximumDays = Tormevo.Model.SystemConfiguration.Current.VendorOpenInvestigationMaximumDays
        CollectLeadTest = Tormevo.Model.SystemConfiguration.Current.CollectLeadTest
        AnthropometricCutOffDays = Tormevo.Model.SystemConfiguration.Current.AnthropometricCutOffDays
        BioChemicalCutOffDays = Tormevo.Model.SystemConfiguration.Current.BioChemicalCutOffDays
        CheckAccountNumber = Tormevo.Model.SystemConfiguration.Current.CheckAccountNumber
        CheckRoutingNumber = Tormevo.Model.SystemConfiguration.Current.CheckRoutingNumber
        CheckBlockLength = Tormevo.Model.SystemConfiguration.Current.CheckBlockLength
        MaximumNumberofFoodItemsAllowedPerCheck = Tormevo.Model.SystemConfiguration.Current.MaximumNumberofFoodItemsAllowedPerCheck
        MaximumNumberOfLinesAllowedPerCheck = Tormevo.Model.SystemConfiguration.Current.MaximumNumberOfLinesAllowedPerCheck
        NoOfDaysBeforeRecertificationStarts = Tormevo.Model.SystemConfiguration.Current.NoOfDaysBeforeRecertificationStarts
        BankingProvider = Tormevo.Model.SystemConfiguration.Current.BankingProvider
        VendorSlotUsage = Tormevo.Model.SystemConfiguration.Current.VendorSlotUsage
        VendorPortalAppInstructionUploadVendorForms = Tormevo.Model.SystemConfiguration.Current.VendorPortalAppInstructionUploadVendorForms
        VendorPortalAppUploadVendorForms = Tormevo.Model.SystemConfiguration.Current.VendorPortalAppUploadVendorForms
        UtilizeAttestation = Tormevo.Model.SystemConfiguration.Current.UtilizeAttestation
        ' PeerGroups
        OverPayDaysDue = Tormevo.Model.SystemConfiguration.Current.OverPayDaysDue
        ' This flag decides which of the two peer group selections is filled from the model and
        ' which one is cleared.
        IsDedicatedAbove50PctPeerGroup = Tormevo.Model.SystemConfiguration.Current.IsDedicatedAbove50PctPeerGroup
        If IsDedicatedAbove50PctPeerGroup Then
            ' PeerGroups must already be populated before LoadData runs. When it is Nothing or
            ' empty, SelectedPeerGroup keeps whatever it held before. FirstOrDefault gives Nothing
            ' when no group has the stored DedicatedAbove50PctPeerGroupID.
            If Me.PeerGroups IsNot Nothing AndAlso Me.PeerGroups.Count > 0 Then Me.SelectedPeerGroup = Me.PeerGroups.Where(Function(_pg) _pg.ID = Tormevo.Model.SystemConfiguration.Current.DedicatedAbove50PctPeerGroupID).FirstOrDefault()
            Me.SelectedMARPeerGroup = Nothing
        Else
            ' This is the opposite case: the dedicated selection is cleared and the MAR peer group
            ' is looked up by HiddenMARPeerGroupID instead. An unmatched ID gives Nothing, and a
            ' Nothing or empty list leaves the MAR selection untouched.
            Me.SelectedPeerGroup = Nothing
            If Me.PeerGroupsWithMAR IsNot Nothing AndAlso Me.PeerGroupsWithMAR.Count > 0 Then
                Me.SelectedMARPeerGroup = Me.PeerGroupsWithMAR.Where(Function(_pg) _pg.ID = Tormevo.Model.SystemConfiguration.Current.HiddenMARPeerGroupID).FirstOrDefault()
            End If
        End If

        IsPriceSurveyNTEVisible = Tormevo.Model.SystemConfiguration.Current.IsPriceSurveyNTEVisible
        VendorExpirationyearInterval = Tormevo.Model.SystemConfiguration.Current.VendorExpirationYearInterval
        PriceSurveyEffectiveDateMaxDaysInFuture = Tormevo.Model.SystemConfiguration.Current.PriceSurveyEffectiveDateMaxDaysInFuture
        RoutineMonitoringVisitReviewPeriods = Tormevo.Model.SystemConfiguration.Current.RoutineMonitoringVisitReviewPeriods
        RoutineMonitoringVisitReviewLength = Tormevo.Model.SystemConfiguration.Current.RoutineMonitoringVisitReviewLength

        MinimumWaitDaysToResubmitPriceSurvey = Tormevo.Model.SystemConfiguration.Current.MinimumWaitDaysToResubmitPriceSurvey
        MaximumDaysGracePriceSurveyResubmissionAllowed = Tormevo.Model.SystemConfiguration.Current.MaximumDaysGracePriceSurveyResubmissionAllowed
        PriceSurveyResubmissionsAllowed = Tormevo.Model.SystemConfiguration.Current.PriceSurveyResubmissionsAllowed
        IsFMBooklets = Tormevo.Model.SystemConfiguration.Current.IsFMBooklets


        ' PeerGroups Evaluations
        IsPeerGroupEvaluationPartialTimeFrame = Tormevo.Model.SystemConfiguration.Current.IsPeerGroupEvaluationPartialTimeFrame
        IsPeerGroupEvaluationCompleteTimeFrame = Tormevo.Model.SystemConfiguration.Current.IsPeerGroupEvaluationCompleteTimeFrame
        ' Populate the Issuance Cycle and Peer Group for Vendor Configuration.
        IssuanceFrequencies = ConfigurationVM.IssuanceFrequency

        ' Issuance Fund Alternative Funding     
        AllowAlternateFunding = Tormevo.Model.SystemConfiguration.Current.AllowAlternateFunding
        ' Issuance Fund Additional Formula     
        AllowAdditionalFormula = Tormevo.Model.SystemConfiguration.Current.AllowAdditionalFormula
        'Allow Void Force Pay FI        
        IsVoidFIAfterForcePay = Tormevo.Model.SystemConfiguration.Current.IsVoidFIAfterForcePay
        'Void Force Pay Reason from Database
        ForcePayVoidReasons = ConfigurationVM.ForcePayVoidReasons
        'Void Force Pay Selected Reason
        If Tormevo.Model.SystemConfiguration.Current.ForcePayVoidReasonID > 0 Then
            ' Only a positive stored ID triggers a lookup; with 0 or below, SelectedVoidReason
            ' keeps its prior value. An ID that is not in ForcePayVoidReasons gives Nothing rather
            ' than an error.
            SelectedVoidReason = ForcePayVoidReasons.Where(Function(R) R.ID = Tormevo.Model.SystemConfiguration.Current.ForcePayVoidReasonID).FirstOrDefault()
        End If
        MaximumNumberOfForcePayments = Tormevo.Model.SystemConfiguration.Current.MaximumNumberOfForcePayments
        NumberOfDaysPriorToFDTS = Tormevo.Model.SystemConfiguration.Current.NumberOfDaysPriorToFDTS

        'Issuance Frequency Enable State       
        If Tormevo.Model.SystemConfiguration.Current.IssuanceFrequency > 0 Then
            ' Unlike the FirstOrDefault lookups above, Single throws InvalidOperationException
            ' when the stored ID matches no item or more than one. So a positive stored ID must
            ' appear exactly once in ConfigurationVM.IssuanceFrequency, while a value of 0 skips
            ' the lookup and leaves the selection as it was.
            Me.IssuanceFrequency = ConfigurationVM.IssuanceFrequency.Where(Function(_Item) _Item.ID = Tormevo.Model.SystemConfiguration.Current.IssuanceFrequency).Single()
        End If

        ' New Applicant Price Acceptance Method
        NewApplicantPriceAcceptanceMethods = ConfigurationVM.NewApplicantPriceAcceptanceMethods
        If Tormevo.Model.SystemConfiguration.Current.NewApplicantPriceAcceptanceMethodId > 0 Then
            ' The same exactly-once rule applies here. A positive ID missing from the method list
            ' makes LoadData throw at this line, and every setting after it stays unloaded.
            Me.NewApplicantPriceAcceptanceMethod = ConfigurationVM.NewApplicantPriceAcceptanceMethods.Where(Function(_Item) _Item.ID = Tormevo.Model.SystemConfiguration.Current.NewApplicantPriceAcceptanceMethodId).Single()

        End If

        ViolationReviewPeriodDefinitions = ConfigurationVM.ViolationReviewPeriodDefinitions
        If Tormevo.Model.SystemConfiguration.Current.ViolationReviewPeriodDefinitionId > 0 Then
            ' Same Single lookup against the violation review period definitions, with the same
            ' exception when the stored ID is absent or repeated.
            Me.ViolationReviewPeriodDefinition = ConfigurationVM.ViolationReviewPeriodDefinitions.Where(Function(_Item) _Item.ID = Tormevo.Model.SystemConfiguration.Current.ViolationReviewPeriodDefinitionId).Single()
        End If

        MultipleDisqualificationsImplementations = ConfigurationVM.MultipleDisqualificationsImplementations
        If Tormevo.Model.SystemConfiguration.Current.MultipleDisqualificationsImplementationId > 0 Then
            ' Same Single lookup for the disqualification implementation. A stored positive ID
            ' with no match ends loading here.
            Me.MultipleDisqualificationsImplementation = ConfigurationVM.MultipleDisqualificationsImplementations.Where(Function(_Item) _Item.ID = Tormevo.Model.SystemConfiguration.Current.MultipleDisqualificationsImplementationId).Single()
        End If

        IsFMBooklets = Tormevo.Model.SystemConfiguration.Current.IsFMBooklets
        IsFMChecks = Tormevo.Model.SystemConfiguration.Current.IsFMChecks
        IsFMEBT = Tormevo.Model.SystemConfiguration.Current.IsFMEBT
        FMEBTIssuerID = Tormevo.Model.SystemConfiguration.Current.FMEBTIssuerID
        FMEBTNumLength = Tormevo.Model.SystemConfiguration.Current.FMEBTNumLength
        ' IsStandardPackageSelected is also exposed as IsStandardFoodPackage further down, so both
        ' names read this one value.
        IsStandardPackageSelected = Tormevo.Model.SystemConfiguration.Current.IsStandardPackageSelected
        IsManualTemplateSelected = Tormevo.Model.SystemConfiguration.Current.IsManualTemplateSelected
        IsSuggestDefaultFormulaAmount = Tormevo.Model.SystemConfiguration.Current.IsSuggestDefaultFormulaAmount
        IsMonthBasedIssuanceCycle = Tormevo.Model.SystemConfiguration.Current.IsMonthBasedIssuanceCycle
        CanIncreaseFormulaMidMonth = Tormevo.Model.SystemConfiguration.Current.CanIncreaseFormulaMidMonth
        ApplicationExpiryDays = Tormevo.Model.SystemConfiguration.Current.ApplicationExpiryDays
        ' Takes the model's RequireHtWtWhenNotPhysicalyPresent setting. The view model and model
        ' names differ, so follow the model name when tracing where this value is saved.
        RequiresAnthroWhenNotPresent = Tormevo.Model.SystemConfiguration.Current.RequireHtWtWhenNotPhysicalyPresent
        RequiresBiochemical = Tormevo.Model.SystemConfiguration.Current.RequireBiochemical
        RequiresBioWhenNotPresent = Tormevo.Model.SystemConfiguration.Current.RequireBioWhenNotPresent
        PendingPregnancyProof = Tormevo.Model.SystemConfiguration.Current.PendingPregnancyProof
        PendingIdentityProof = Tormevo.Model.SystemConfiguration.Current.PendingIdentityProof
        PendingResidencyProof = Tormevo.Model.SystemConfiguration.Current.PendingResidencyProof
        PendingIncomeProof = Tormevo.Model.SystemConfiguration.Current.PendingIncomeProof
        ' Pending proof implies required proof. With PendingPregnancyProof True and the model's
        ' RequirePregnancyProof False, the screen still shows required as True; it is False only
        ' when both are False.
        RequirePregnancyProof = PendingPregnancyProof OrElse Tormevo.Model.SystemConfiguration.Current.RequirePregnancyProof
        RequiresProofOfMultipleGestation = Tormevo.Model.SystemConfiguration.Current.RequireProofofMultipleGestation
        ' Comes from the model's IsChildHCControlRequired, a differently named setting.
        IsChildHCRequired = Tormevo.Model.SystemConfiguration.Current.IsChildHCControlRequired
        FIExpiresafterDays = Tormevo.Model.SystemConfiguration.Current.FIExpiresafterDays
        ContractExpiresInDays = Tormevo.Model.SystemConfiguration.Current.ContractExpiresInDays
        CanIssueFromFormulaWarehouse = Tormevo.Model.SystemConfiguration.Current.CanIssueFromFormulaWarehouse
        ' # of months (Duration) that a Medical Documentation is considered valid
        m_MedicalDocumentationDurationInMonths = Tormevo.Model.SystemConfiguration.Current.MedicalDocumentationDurationInMonths
        ' Max number of months for a Medical Documentation
        m_MaxMedicalDocumentationDurationInMonths = Tormevo.Model.SystemConfiguration.Current.MaxMedicalDocumentationDurationInMonths
        ' Unique config. settings for IFV to CVV
        MinAgeInMonthsForIFVtoCVVInfantSubstitution = Tormevo.Model.SystemConfiguration.Current.MinAgeInMonthsForIFVtoCVVInfantSubstitution
        IFVtoCVVInfantSubstitutionValue = Tormevo.Model.SystemConfiguration.Current.IFVToCVVInfantSubstitutionValue
        MaxMilkSubstitutionC1 = Tormevo.Model.SystemConfiguration.Current.MaxMilkSubstitutionC1
        MaxMilkSubstitutionC25 = Tormevo.Model.SystemConfiguration.Current.MaxMilkSubstitutionC25
        MaxMilkSubstitutionWomen = Tormevo.Model.SystemConfiguration.Current.MaxMilkSubstitutionWomen
        MaxMilkSubstitutionFP7 = Tormevo.Model.SystemConfiguration.Current.MaxMilkSubstitutionFP7
        PlaceCAPOrderInAdvanceDays = Tormevo.Model.SystemConfiguration.Current.PlaceCAPOrderInAdvanceDays
        ImmunizationIntegrated = Tormevo.Model.SystemConfiguration.Current.ImmunizationIntegrated
        ' Probationable
        Probationable = Tormevo.Model.SystemConfiguration.Current.Probationable
        FirstProbationAlertDays = Tormevo.Model.SystemConfiguration.Current.FirstProbationAlertDays
        SecondProbationAlertDays = Tormevo.Model.SystemConfiguration.Current.SecondProbationAlertDays
        ProbationEndDays = Tormevo.Model.SystemConfiguration.Current.ProbationEndDays
        PastWICSaleInMonth = Tormevo.Model.SystemConfiguration.Current.PastWICSaleInMonth
        ' Punitive Amount 
        PercentUsedforPunitiveAmount = Tormevo.Model.SystemConfiguration.Current.PercentUsedforPunitiveAmount
        ' Max Fine Amounts
        MaxAmountPerViolation = Tormevo.Model.SystemConfiguration.Current.MaxAmountPerViolation
        MaxAmountPerInvestigation = Tormevo.Model.SystemConfiguration.Current.MaxAmountPerInvestigation
        ' MaxPercentCMPIncrease
        MaxPercentCMPIncrease = Tormevo.Model.SystemConfiguration.Current.MaxPercentCMPIncrease
        ' MaxPercentCMPReduction    
        MaxPercentCMPReduction = Tormevo.Model.SystemConfiguration.Current.MaxPercentCMPReduction
        ' IsLocalAgencyOfCMP
        IsLocalAgencyOfCMP = Tormevo.Model.SystemConfiguration.Current.IsLocalAgencyOfCMP
        ' IsSanctionPoints
        IsSanctionPoints = Tormevo.Model.SystemConfiguration.Current.IsSanctionPoints
        ' months to review
        ReviewPeriodMonths = Tormevo.Model.SystemConfiguration.Current.ReviewPeriodMonths
        ' StateFipsCode
        StateFipsCode = Tormevo.Model.SystemConfiguration.Current.StateFipsCode
        ' web link for Online Nutrition Education
        OnlineNutritionEducationLink = Tormevo.Model.SystemConfiguration.Current.OnlineNutritionEducationLink
        ' WICHealth Video Link
        WICHealthGUID = Tormevo.Model.SystemConfiguration.Current.WICHealthGUID
        'ProgramCharacteristics Status
        ProgramCharacteristicsStatus = Tormevo.Model.SystemConfiguration.Current.ProgramCharacteristicsStatus
        'ProgramCharacteristics Year
        ProgramCharacteristicsYear = Tormevo.Model.SystemConfiguration.Current.ProgramCharacteristicsYear
        ' Sanction Point Disqualification Threshold
        SanctionPointDisqualificationThreshold = Tormevo.Model.SystemConfiguration.Current.SanctionPointDisqualificationThreshold
        ' Sanction Point Lifetime in Days
        SanctionPointLifetimeDays = Tormevo.Model.SystemConfiguration.Current.SanctionPointLifetimeDays
        NumberOfDaysToAppeal = Tormevo.Model.SystemConfiguration.Current.NumberOfDaysToAppeal
        ContractExpirationExpiresViolations = Tormevo.Model.SystemConfiguration.Current.ContractExpirationExpiresViolations

        ApplyPeerGroupDelay = Tormevo.Model.SystemConfiguration.Current.ApplyPeerGroupDelay
        MinimumPeerGroupDays = Tormevo.Model.SystemConfiguration.Current.MinimumPeerGroupDays
        RequiredUpperCase = Tormevo.Model.SystemConfiguration.Current.RequiredUpperCase
        IsImmunizationConsentRequired = Tormevo.Model.SystemConfiguration.Current.IsImmunizationConsentRequired
        DefaultSenderEmailAddress = Tormevo.Model.SystemConfiguration.Current.DefaultSenderEmailAddress
        ' Comes from the model's IsSubcategoryLevelPriceSurvey. The names differ, so the model
        ' name is the one to follow when tracing this value.
        IsUPCLevelPriceSurvey = Tormevo.Model.SystemConfiguration.Current.IsSubcategoryLevelPriceSurvey
        ' The existing configuration variable has an amount in decimal format 0.03 etc..
        ' However the UI requires percent. Hence multiplying by 100.
        TargetFoodExpensePercent = Tormevo.Model.SystemConfiguration.Current.TargetFoodExpensePercent * 100
        TargetNsaAdminPercent = Tormevo.Model.SystemConfiguration.Current.TargetNsaAdminPercent * 100
        TargetNsaBreastfeedingPercent = Tormevo.Model.SystemConfiguration.Current.TargetNsaBreastfeedingPercent * 100
        TargetNsaNutEdPercent = Tormevo.Model.SystemConfiguration.Current.TargetNsaNutEdPercent * 100
        TargetStateToFederalParticipantCostPercent = Tormevo.Model.SystemConfiguration.Current.TargetStateToFederalParticipantCostPercent * 100
        NsaBreakout = Tormevo.Model.SystemConfiguration.Current.NsaBreakout
        CaseloadAllocateDirectToClinic = Tormevo.Model.SystemConfiguration.Current.CaseloadAllocateDirectToClinic
        ' Uses the same fraction-to-percent scaling as the target percentages above, applied to
        ' the caseload thresholds and multipliers; a stored multiplier of 1.1 is shown as 110.
        NCCaseloadCalculationLowThreshold = Tormevo.Model.SystemConfiguration.Current.NCCaseloadCalculationLowThreshold * 100
        NCCaseloadCalculationHighThreshold = Tormevo.Model.SystemConfiguration.Current.NCCaseloadCalculationHighThreshold * 100
        NCCaseloadCalculationLowMultiplier = Tormevo.Model.SystemConfiguration.Current.NCCaseloadCalculationLowMultiplier * 100
        NCCaseloadCalculationHighMultiplier = Tormevo.Model.SystemConfiguration.Current.NCCaseloadCalculationHighMultiplier * 100
        IsIgnoreJun30 = Tormevo.Model.SystemConfiguration.Current.IsIgnoreJun30
        ' Also scaled by 100; a stored 0.3 is shown as 30.
        MinStateMatchingFMAdminPercent = Tormevo.Model.SystemConfiguration.Current.MinStateMatchingFMAdminPercent * 100
        UseRegionalArea = Tormevo.Model.SystemConfiguration.Current.UseRegionalArea
        RegionalAreaName = Tormevo.Model.SystemConfiguration.Current.RegionalAreaName
        IsNonWicAppointmentType = Tormevo.Model.SystemConfiguration.Current.IsNonWicAppointmentType
        EnablePendingList = Tormevo.Model.SystemConfiguration.Current.EnablePendingList
        DuplicateAppointmentsRestrictionNumberOfDays = Tormevo.Model.SystemConfiguration.Current.DuplicateAppointmentsRestrictionNumberOfDays
        NextPossibleAppointmentStartDateOffset = Tormevo.Model.SystemConfiguration.Current.NextPossibleAppointmentStartDateOffset
        NextPossibleAppointmentEndDateOffset = Tormevo.Model.SystemConfiguration.Current.NextPossibleAppointmentEndDateOffset
        MaximumAppointmentSearchInDays = Tormevo.Model.SystemConfiguration.Current.MaximumAppointmentSearchInDays
        ClinicDashboardRefreshSeconds = Tormevo.Model.SystemConfiguration.Current.ClinicDashboardRefreshSeconds
        HighRiskExpirationDays = Tormevo.Model.SystemConfiguration.Current.HighRiskExpirationDays
        RequireSourceOfDrinkingWater = Tormevo.Model.SystemConfiguration.Current.RequireSourceOfDrinkingWater
        RequireVendorConflictOfInterest = Tormevo.Model.SystemConfiguration.Current.RequireVendorConflictOfInterest
        RequireEmployeeConflictOfInterest = Tormevo.Model.SystemConfiguration.Current.RequireEmployeeConflictOfInterest
        RequireSourceOfInformationForWIC = Tormevo.Model.SystemConfiguration.Current.RequireSourceOfInformationForWIC
        AssignHighRisks = Tormevo.Model.SystemConfiguration.Current.AssignHighRisks
        View2to20GrowthCharts = Tormevo.Model.SystemConfiguration.Current.View2to20GrowthCharts
        ' This setting is nullable in the model. When it has no value, the screen shows 30 days
        ' instead.
        If Tormevo.Model.SystemConfiguration.Current.FoodBasketAnalysisMinimumDaysRequired.HasValue Then
            FoodBasketAnalysisMinimumDaysRequired = Tormevo.Model.SystemConfiguration.Current.FoodBasketAnalysisMinimumDaysRequired.Value
        Else
            'In some of the un-managed environments this config value is not available.
            FoodBasketAnalysisMinimumDaysRequired = 30
        End If
        ' Same nullable handling for the maximum analysis window, which also falls back to 30.
        ' With neither value stored, the minimum and maximum are equal.
        If Tormevo.Model.SystemConfiguration.Current.FoodBasketAnalysisMaximumDaysToAnalyze.HasValue Then
            FoodBasketAnalysisMaximumDaysToAnalyze = Tormevo.Model.SystemConfiguration.Current.FoodBasketAnalysisMaximumDaysToAnalyze.Value
        Else
            FoodBasketAnalysisMaximumDaysToAnalyze = 30
        End If
        ' These percentages are copied without the factor of 100 used for the target percentages
        ' above, so they appear in whatever unit the model stores.
        FoodStandardPercentage = Tormevo.Model.SystemConfiguration.Current.FoodStandardPercentage
        FoodExceptionPercentage = Tormevo.Model.SystemConfiguration.Current.FoodExceptionPercentage
        NSAStandardPercentage = Tormevo.Model.SystemConfiguration.Current.NSAStandardPercentage
        NSAExceptionPercentage = Tormevo.Model.SystemConfiguration.Current.NSAExceptionPercentage
        FMFoodStandardPercentage = Tormevo.Model.SystemConfiguration.Current.FMFoodStandardPercentage
        FMFoodExceptionPercentage = Tormevo.Model.SystemConfiguration.Current.FMFoodExceptionPercentage

        FMAdminStandardPercentage = Tormevo.Model.SystemConfiguration.Current.FMAdminStandardPercentage
        FMAdminExceptionPercentage = Tormevo.Model.SystemConfiguration.Current.FMAdminExceptionPercentage

        NSA2MIS = Tormevo.Model.SystemConfiguration.Current.NSA2MIS
        NSA2NSA = Tormevo.Model.SystemConfiguration.Current.NSA2NSA
        FinancialDayOfMonth = Tormevo.Model.SystemConfiguration.Current.FinancialDayOfMonth
        MaxTrainingEventParticipantsPerVendor = Tormevo.Model.SystemConfiguration.Current.MaxTrainingEventParticipantsPerVendor
        DetectDoranScales = Tormevo.Model.SystemConfiguration.Current.DetectDoranScales
        DetectSecaFlash101 = Tormevo.Model.SystemConfiguration.Current.DetectSecaFlash101
        DetectHealthOMeter = Tormevo.Model.SystemConfiguration.Current.DetectHealthOMeter
        NSAThreshold = Tormevo.Model.SystemConfiguration.Current.NSAThreshold
        FoodThreshold = Tormevo.Model.SystemConfiguration.Current.FoodThreshold
        IsMidmonthInvoice = Tormevo.Model.SystemConfiguration.Current.IsMidmonthInvoice
        WeeksGestationFullTerm = Tormevo.Model.SystemConfiguration.Current.WeeksGestationFullTerm
        WeeksGestationPreTermCutoff = Tormevo.Model.SystemConfiguration.Current.WeeksGestationPreTermCutoff
        ' Enable Alert for immunization Blood work due date
        AlertBloodworkDueDate = Tormevo.Model.SystemConfiguration.Current.AlertBloodworkDueDate
        SelectedSigPadType = Tormevo.Model.SystemConfiguration.Current.SelectedSigPadType
        IsSSNVisible = Tormevo.Model.SystemConfiguration.Current.IsSSNVisible
        IsMilitaryStatusVisible = Tormevo.Model.SystemConfiguration.Current.IsMilitaryStatusVisible
        AllowBreastPumpIssuanceForPregnantWomen = Tormevo.Model.SystemConfiguration.Current.AllowBreastPumpIssuanceForPregnantWomen
        AllowPeerCounselingPregnantWomen = Tormevo.Model.SystemConfiguration.Current.AllowPeerCounselingPregnantWomen

        DaysInAdvance = Tormevo.Model.SystemConfiguration.Current.DaysInAdvance
        EmailDaysInAdvance = Tormevo.Model.SystemConfiguration.Current.EmailDaysInAdvance

        ' Zero is shown as an empty box rather than "0", and any other value becomes its text; 3
        ' becomes "3". IIf evaluates both branches and returns Object, which ToString turns into
        ' text.
        SMSDaysInAdvance = IIf(Tormevo.Model.SystemConfiguration.Current.SMSDaysInAdvance = 0, "", Tormevo.Model.SystemConfiguration.Current.SMSDaysInAdvance).ToString()
        EMailFromAddress = Tormevo.Model.SystemConfiguration.Current.EMailFromAddress

        InitialCertificationFileName = Tormevo.Model.SystemConfiguration.Current.InitialCertificationFileName
        MissedInitialCertificationFileName = Tormevo.Model.SystemConfiguration.Current.MissedInitialCertificationFileName
        NutritionEducationFileName = Tormevo.Model.SystemConfiguration.Current.NutritionEducationFileName
        MissedNutritionEducationFileName = Tormevo.Model.SystemConfiguration.Current.MissedNutritionEducationFileName
        StateFileName = Tormevo.Model.SystemConfiguration.Current.StateFileName
        ResultsFileName = Tormevo.Model.SystemConfiguration.Current.ResultsFileName
        CustomSpellCheckDictionaryPaths = Tormevo.Model.SystemConfiguration.Current.CustomSpellCheckDictionaryPaths
        ShowActiveRecords = Tormevo.Model.SystemConfiguration.Current.ShowActiveRecords
        UtilizeEndofTheMonthForCertEndDate = Tormevo.Model.SystemConfiguration.Current.UtilizeEndofTheMonthForCertEndDate
        AllowDuplicateIndividualLinking = Tormevo.Model.SystemConfiguration.Current.AllowDuplicateIndividualLinking
        SMTPIPaddress = Tormevo.Model.SystemConfiguration.Current.SMTPIPaddress
        PortNumber = Tormevo.Model.SystemConfiguration.Current.PortNumber
        WebProxyAddress = Tormevo.Model.SystemConfiguration.Current.WebProxyAddress
        WebProxyPortNumber = Tormevo.Model.SystemConfiguration.Current.WebProxyPortNumber
        ' New Config to Run Automated Process to Calculate Total Employee and Role based on FTE equivalents.
        AutomatedWICStaffRoleFTEDataload = Tormevo.Model.SystemConfiguration.Current.AutomatedWICStaffRoleFTEDataload
        RequireApprovalForUserRoleAssignmentProcess = Tormevo.Model.SystemConfiguration.Current.RequireApprovalForUserRoleAssignmentProcess

        '' Disallow toggling to Internal if External Authencation is switched off
        If PerformExternalAuthentication = False Then
            ' Reached when PerformExternalAuthentication is False. That value is read but never
            ' loaded in this method, so it must be set before LoadData. Internal authentication is
            ' then forced on regardless of what the model stores, so after loading the two are
            ' never both off.
            AllowInternalAuthentication = True
        Else
            ' The stored setting decides only when external authentication is on.
            AllowInternalAuthentication = Tormevo.Model.SystemConfiguration.Current.AllowInternalAuthentication
        End If




        SecurityPermissionsGracePeriodMinutes = Tormevo.Model.SystemConfiguration.Current.SecurityPermissionsGracePeriodMinutes
        ' Backing field written directly, as with the link fields below, so no property setter
        ' runs for these values during loading.
        m_SystemTitle = Tormevo.Model.SystemConfiguration.Current.SystemTitle
        TormevoReleaseSourceLocation = Tormevo.Model.SystemConfiguration.Current.TormevoReleaseSourceLocation
        IsEBTEnabled = Tormevo.Model.SystemConfiguration.Current.IsEBTEnabled
        IsFullyEBT = Tormevo.Model.SystemConfiguration.Current.IsFullyEBT
        IsCalculateNTEforFIType = Tormevo.Model.SystemConfiguration.Current.IsCalculateNTEforFIType

        PurchasesCount = Tormevo.Model.SystemConfiguration.Current.PurchasesCount
        CardIssuancesCount = Tormevo.Model.SystemConfiguration.Current.CardIssuancesCount
        WICEBTSystemID = Tormevo.Model.SystemConfiguration.Current.WICEBTSystemID
        WICMISSystemID = Tormevo.Model.SystemConfiguration.Current.WICMISSystemID
        MessageVersion = Tormevo.Model.SystemConfiguration.Current.MessageVersion
        EbtAuthenticationTimeout = Tormevo.Model.SystemConfiguration.Current.EbtAuthenticationTimeout
        EbtCardNumberLength = Tormevo.Model.SystemConfiguration.Current.EbtCardNumberLength
        EbtCardIssuerIdentificationNumbers = Tormevo.Model.SystemConfiguration.Current.EbtCardIssuerIdentificationNumbers
        ' video chat
        m_MaximmumNoOfAppointmentCancellatationAllowedForParticipants = Tormevo.Model.SystemConfiguration.Current.MaximmumNoOfAppointmentCancellatationAllowedForParticipants
        m_MaximmumNoOfAppointmentRescheduleAllowedForParticipants = Tormevo.Model.SystemConfiguration.Current.MaximmumNoOfAppointmentRescheduleAllowedForParticipants
        m_PrivacyPolicyLink = Tormevo.Model.SystemConfiguration.Current.PrivacyPolicyLink
        m_TermOfUseLink = Tormevo.Model.SystemConfiguration.Current.TermOfUseLink
        m_NonDiscriminationLink = Tormevo.Model.SystemConfiguration.Current.NonDiscriminationLink
        m_EEOLink = Tormevo.Model.SystemConfiguration.Current.EEOLink
        m_ENELink = Tormevo.Model.SystemConfiguration.Current.ENELink
        m_VendorGuidanceLink = Tormevo.Model.SystemConfiguration.Current.VendorGuidanceLink
        m_TelehealthNortariaRegisterLink = Tormevo.Model.SystemConfiguration.Current.TelehealthNortariaRegisterLink

        ' The second argument is the selected state agency's ID. SelectedStateAgency has to be
        ' set, or reading its ID throws NullReferenceException here.
        Dim clinicFunctionOrderList = Tormevo.Model.ClinicFunctionOrder.GetClinicCertificationFunctionOrders(0, Tormevo.Model.AppUser.SelectedStateAgency.ID)

        ' Drops items whose page view is one of the three named views and wraps each remaining
        ' model item in a new ClinicFunctionOrder view model. Every item needs a NavPage, or the
        ' filter throws NullReferenceException. The result goes to the field, so no setter
        ' notification runs.
        m_StateCertificationFunctionOrders = New ObservableCollection(Of ClinicFunctionOrder)(From x In clinicFunctionOrderList
                                                                                              Where x.NavPage.View <> "PregnancyView" _
                                                                                              AndAlso x.NavPage.View <> "IssueIdentificationDocument" _
                                                                                              AndAlso x.NavPage.View <> "EditWoman"
                                                                                              Select New ClinicFunctionOrder(x))


        MonitoringPercent = Tormevo.Model.SystemConfiguration.Current.MonitoringPercent

        ' SelectedMonth and SelectedDay are assigned before LoadMonths fills CalendarMonths
        ' further down, so any lookup their setters make against that list sees the list as it
        ' stood before this load.
        SelectedMonth = Tormevo.Model.SystemConfiguration.Current.SelectedMonth
        SelectedDay = Tormevo.Model.SystemConfiguration.Current.SelectedDay
        EnvironmentalHealthLabExecutionDay = Tormevo.Model.SystemConfiguration.Current.EnvironmentalHealthLabExecutionDay
        IncludeActualInGrossObligationEstimate = Tormevo.Model.SystemConfiguration.Current.IncludeActualInGrossObligationEstimate
        AllocatetoFood = Tormevo.Model.SystemConfiguration.Current.AllocatetoFood
        AllocatetoNSA = Tormevo.Model.SystemConfiguration.Current.AllocatetoNSA

        ' Phalcon Integration
        If Tormevo.Model.AppUser.SelectedStateAgency.StateID = StateView.Alabama Then
            VisibleOnlyforAlabama = True
            PhalconIntegrated = Tormevo.Model.SystemConfiguration.Current.PhalconIntegrated
        End If
        ' Holiday related configurations
        LoadMonths()
        ' LoadHolidays filters by m_DisplayYear, which this method does not set, so the year to
        ' display must be chosen beforehand.
        LoadHolidays()
        LoadDaysOfWeek()
        ' After this subscription, each published HolidayDateUpdated event reloads the holiday
        ' list through OnHolidayDateUpdated.
        EventAggregatorservice.EventService.GetEvent(Of ClinicDefaultSettings.HolidayDateUpdated)().Subscribe(New Action(Of Object)(AddressOf OnHolidayDateUpdated))
        ' Assigned through the property, whose setter marks the page dirty when the loaded value
        ' differs from the field's current value.
        AllowLocalHolidays = Tormevo.Model.SystemConfiguration.Current.AllowLocalHolidays

        ' Only a stored ProrationTypeID of exactly 1 gives the one-fourth text. Any other value,
        ' including 0, is shown as the one-third text.
        ProrationType = If(Tormevo.Model.SystemConfiguration.Current.ProrationTypeID = 1, "1/4th Proration", "1/3rd Proration")
        ExamineFMFunds = Tormevo.Model.SystemConfiguration.Current.ExamineFMFunds
        StateAccountingFinanceFromEmailAddress = Tormevo.Model.SystemConfiguration.Current.StateAccountingFinanceFromEmailAddress
        StateAccountingFinanceToEmailAddress = Tormevo.Model.SystemConfiguration.Current.StateAccountingFinanceToEmailAddress
        IsYearInterval = Tormevo.Model.SystemConfiguration.Current.IsYearInterval
        VendorContractEndDate = Tormevo.Model.SystemConfiguration.Current.VendorContractEndDate
        IsPerctRecordCount = Tormevo.Model.SystemConfiguration.Current.IsPerctRecordCount
        PercentHighRisk = Tormevo.Model.SystemConfiguration.Current.PercentHighRisk
        IsExemptSpecialorMedicalFood = Tormevo.Model.SystemConfiguration.Current.IsExemptSpecialorMedicalFood
        PregnantWoman = Tormevo.Model.SystemConfiguration.Current.PregnantWoman
        BreastfeedingWoman = Tormevo.Model.SystemConfiguration.Current.BreastfeedingWoman
        NonBreastfeedingWoman = Tormevo.Model.SystemConfiguration.Current.NonBreastfeedingWoman
        Infant = Tormevo.Model.SystemConfiguration.Current.Infant
        Child = Tormevo.Model.SystemConfiguration.Current.Child

        ' When the model has no vendor contract end date, the screen shows today's date from
        ' TormevoDate.Today. Only the view model value changes;
        ' Tormevo.Model.SystemConfiguration.Current is not touched here.
        If VendorContractEndDate Is Nothing Then
            VendorContractEndDate = Tormevo.Model.TormevoDate.Today
        End If

        VendorReauthorizeDaysThreshold = Tormevo.Model.SystemConfiguration.Current.VendorReauthorizeDaysThreshold
        VendorDisqualificationDaysEndingThreshold = Tormevo.Model.SystemConfiguration.Current.VendorDisqualificationDaysEndingThreshold
        RestrictVendorManagementToLocalAgencies = Tormevo.Model.SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies
        ' These control-named properties are loaded one by one. Each radio button pair comes from
        ' two separate model flags, so which button is on depends on what the model stores for
        ' both.
        chkUtilizeFM = Tormevo.Model.SystemConfiguration.Current.UtilizeFM
        chkFMType_Farmer = Tormevo.Model.SystemConfiguration.Current.FMType_Farmer
        chkFMType_Market = Tormevo.Model.SystemConfiguration.Current.FMType_Market
        chkFMType_RoadsideStand = Tormevo.Model.SystemConfiguration.Current.FMType_RoadsideStand
        rbFMEndDateTypeSelection_YearInterval = Tormevo.Model.SystemConfiguration.Current.FMEndDateTypeSelection_YearInterval
        txtFMExpirationyearInterval = Tormevo.Model.SystemConfiguration.Current.FMExpirationyearInterval
        rbFMEndDateTypeSelection_EndDate = Tormevo.Model.SystemConfiguration.Current.FMEndDateTypeSelection_EndDate
        dpFMContractEndDate = Tormevo.Model.SystemConfiguration.Current.FMContractEndDate
        rbFMIssuanceMethod_Booklets = Tormevo.Model.SystemConfiguration.Current.FMIssuanceMethod_Booklets
        rbFMIssuanceMethod_Checks = Tormevo.Model.SystemConfiguration.Current.FMIssuanceMethod_Checks
        FMCheckAccountNumber = Tormevo.Model.SystemConfiguration.Current.FMCheckAccountNumber
        FMCheckRoutingNumber = Tormevo.Model.SystemConfiguration.Current.FMCheckRoutingNumber
        FMExpiresafterDays = Tormevo.Model.SystemConfiguration.Current.FMExpiresafterDays

        ' Same fallback to today for dpFMContractEndDate when the model holds no FM contract end
        ' date.
        If dpFMContractEndDate Is Nothing Then
            dpFMContractEndDate = Tormevo.Model.TormevoDate.Today
        End If
        PriceSurveyResubmissionMonths = Tormevo.Model.SystemConfiguration.Current.PriceSurveyResubmissionMonths

        BatchProcessFailureRecipient = Tormevo.Model.SystemConfiguration.Current.BatchProcessFailureRecipient

        ' If with a nullable first operand returns the stored value when present and 6 otherwise.
        ' A stored 0 stays 0, and only Nothing is replaced.
        ComplianceBuyRedeemedSearchMonths = If(Tormevo.Model.SystemConfiguration.Current.ComplianceBuyRedeemedSearchMonths, 6)

        IsMasterCalendarSlotPurgeEnabled = Tormevo.Model.SystemConfiguration.Current.IsMasterCalendarSlotPurgeEnabled
        ' Falls back to numberOfDaysToAppealLowerLimit, a value held elsewhere in this class, only
        ' when the model value is Nothing.
        MasterCalendarSlotPurgeDays = If(Tormevo.Model.SystemConfiguration.Current.MasterCalendarSlotPurgeDays, numberOfDaysToAppealLowerLimit)

        VendorPortalPriceSurveyDisabled = Tormevo.Model.SystemConfiguration.Current.VendorPortalPriceSurveyDisabled
        VendorPortalApplicationSubmittedMessage = Tormevo.Model.SystemConfiguration.Current.VendorPortalApplicationSubmittedMessage
        ' 365 is used only when nothing is stored, and the inventory survey setting below follows
        ' the same rule.
        NumberOfDaysToReopenAMonitoringVisit = If(Tormevo.Model.SystemConfiguration.Current.NumberOfDaysToReopenAMonitoringVisit, 365)

        NumberOfDaysToReopenAnInventorySurvey = If(Tormevo.Model.SystemConfiguration.Current.NumberOfDaysToReopenAnInventorySurvey, 365)

        ' A missing offset becomes 0, while a stored offset, negative or positive, is kept as it
        ' is.
        EBTDateTimeOffset = If(Tormevo.Model.SystemConfiguration.Current.EBTDateTimeOffset, 0)
        EBTMaximumACHAmount = Tormevo.Model.SystemConfiguration.Current.EBTMaximumACHAmount

        NoOfMinutesBeforeApptToActivateVideoLink = Tormevo.Model.SystemConfiguration.Current.NoOfMinutesBeforeApptToActivateVideoLink
        NoOfDaysAfterApptToRemoveTelehealthData = Tormevo.Model.SystemConfiguration.Current.NoOfDaysAfterApptToRemoveTelehealthData
        NoOfDaysAfterApptToRemoveTelehealthDocuments = Tormevo.Model.SystemConfiguration.Current.NoOfDaysAfterApptToRemoveTelehealthDocuments
    End Sub

    Public Property FMEBTIssuerID As String
        Get
            Return m_FMEBTIssuerID
        End Get
        Set(value As String)
            ' Object.Equals treats Nothing and Nothing as equal, so assigning the same issuer ID
            ' again, including Nothing over Nothing, does nothing. A real change marks the page
            ' dirty before raising the notification.
            If Not Object.Equals(m_FMEBTIssuerID, value) Then
                m_FMEBTIssuerID = value
                SetPageDirty(True)
                RaisePropertyChanged("FMEBTIssuerID")
            End If
        End Set
    End Property

    Public Property FMEBTNumLength As Integer
        Get
            Return m_FMEBTNumLength
        End Get
        Set(value As Integer)
            ' The Integers are boxed and compared by value. Changing 16 to 19 marks the page dirty
            ' and notifies, while setting 16 again does nothing.
            If Not Object.Equals(m_FMEBTNumLength, value) Then
                m_FMEBTNumLength = value
                SetPageDirty(True)
                RaisePropertyChanged("FMEBTNumLength")
            End If
        End Set
    End Property

    ''' <summary>Whether local agencies and clinics may keep holidays of their own besides the state's.</summary>
    Public Property AllowLocalHolidays As Boolean
        Get
            Return m_AllowLocalHolidays
        End Get
        Set(value As Boolean)
            ' The same change-only rule applies, so assigning the current Boolean again neither
            ' dirties the page nor notifies bindings.
            If Not Object.Equals(m_AllowLocalHolidays, value) Then
                m_AllowLocalHolidays = value
                SetPageDirty(True)
                RaisePropertyChanged("AllowLocalHolidays")
            End If
        End Set
    End Property

    ''' <summary>The state agency's holidays of the displayed year, in date order.</summary>
    Public Property Holidays As ObservableCollection(Of StateHolidayVM)
        Get
            Return m_Holidays
        End Get
        Set(value As ObservableCollection(Of StateHolidayVM))
            ' This setter has no equality check and no dirty flag. Every assignment, including the
            ' one each LoadHolidays call makes, replaces the collection and raises the
            ' notification, and the page's dirty state is left alone.
            m_Holidays = value
            RaisePropertyChanged("Holidays")
        End Set
    End Property

    ''' <summary>Shown as the standard food package choice: the same setting as IsStandardPackageSelected.</summary>
    Public Property IsStandardFoodPackage As Boolean
        Get
            ' Keeps no value of its own; reads go straight to IsStandardPackageSelected.
            Return IsStandardPackageSelected
        End Get
        Set(value As Boolean)
            ' Any change notification or dirty marking comes from IsStandardPackageSelected's own
            ' setter; this property raises none under its own name.
            IsStandardPackageSelected = value
        End Set
    End Property

    ''' <summary>Shown as the manual template choice: the same setting as IsManualTemplateSelected.</summary>
    Public Property IsManualTemplate As Boolean
        Get
            ' Keeps no value of its own; reads go straight to IsManualTemplateSelected.
            Return IsManualTemplateSelected
        End Get
        Set(value As Boolean)
            ' As with IsStandardFoodPackage, notification and dirty marking are left to
            ' IsManualTemplateSelected's setter.
            IsManualTemplateSelected = value
        End Set
    End Property

    ''' <summary>Fills the month list with the twelve month names the SelectedMonth setter knows.</summary>
    Private Sub LoadMonths()
        ' The invariant culture's MonthNames array has thirteen entries, the last one empty for
        ' twelve-month calendars. The filter drops that entry, so the list holds the English names
        ' January through December whatever the user's culture is.
        CalendarMonths = Globalization.CultureInfo.InvariantCulture.DateTimeFormat.MonthNames.Where(Function(_Name) Not String.IsNullOrEmpty(_Name)).ToList()
    End Sub

    ''' <summary>Loads the selected state agency's holidays of the displayed year.</summary>
    Private Sub LoadHolidays()
        ' Fetches all of the selected state agency's holidays, keeps only those dated in
        ' m_DisplayYear and sorts them by date. With no holidays in that year, the result is an
        ' empty collection, not Nothing. Each one is tagged with Level "State" to mark it as a
        ' state-level holiday.
        Dim _StateHolidays = Tormevo.Model.AppointmentModule.GetAllStateHolidays(Tormevo.Model.AppUser.SelectedStateAgency.ID)
        Holidays = New ObservableCollection(Of StateHolidayVM)(From _Holiday In _StateHolidays
                                                               Where _Holiday.HolidayDate.Year = m_DisplayYear
                                                               Order By _Holiday.HolidayDate
                                                               Select New StateHolidayVM With {.HolidayDate = _Holiday.HolidayDate, .Name = _Holiday.Name, .Level = "State"})
    End Sub

    ''' <summary>Fills the day list with the days of the week, Sunday first.</summary>
    Private Sub LoadDaysOfWeek()
        ' Enum.GetValues returns the values sorted by their underlying number, Sunday (0) through
        ' Saturday (6), which is why Sunday comes first.
        DaysOfWeek = [Enum].GetValues(GetType(DayOfWeek)).Cast(Of DayOfWeek)().ToList()
    End Sub

    ''' <summary>A clinic holiday's date changed: the holiday list is loaded again.</summary>
    Private Sub OnHolidayDateUpdated(ByVal NewDate As Object)
        ' The date passed in is not used. The whole list is reread from the model for
        ' m_DisplayYear, so any holiday added, moved or removed in that year shows up.
        LoadHolidays()
    End Sub

End Class
