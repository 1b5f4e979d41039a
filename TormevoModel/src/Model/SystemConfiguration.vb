Namespace Tormevo.Model

    ''' <summary>
    ''' The system-wide settings of the state agency, kept by the common data service.
    ''' </summary>
    Public Class SystemConfiguration
        Inherits ModelBase

        ''' <summary>
        ''' The single cached instance behind Current, shared by every caller in the process. It
        ''' starts as Nothing, the first read of Current fills it, and Save replaces it. Every later
        ''' read of Current therefore sees the same object until the next Save.
        ''' </summary>
        Private Shared s_Current As SystemConfiguration

        ''' <summary>The settings in force, read from the common data service on first use.</summary>
        Public Shared ReadOnly Property Current As SystemConfiguration
            Get
                ' Loads lazily: only a read that finds the cache empty calls the common data
                ' service, and later reads return the cached object without a call. If the service
                ' returns Nothing, the field stays Nothing and the next read asks again. Nothing
                ' here locks, so two threads reading on first use may both call the service, and
                ' the later assignment wins.
                If s_Current Is Nothing Then s_Current = DataServicesFactory.GetCommonDataservice().GetSystemConfiguration()
                ' Callers get the shared object itself. Setting a property on Current changes what
                ' every other caller sees at once, but nothing reaches the data service until Save
                ' is called.
                Return s_Current
            End Get
        End Property

        ''' <summary>Stores these settings; the ones the service keeps become Current.</summary>
        Public Sub Save()
            ' The object the service hands back replaces the cache, not Me, so Current reflects
            ' what the service kept. Save may be called on any instance, including one that is not
            ' Current. If the service call throws, the assignment never happens and the old cached
            ' settings stay in force. If it returns Nothing, the next read of Current reloads from
            ' the service.
            s_Current = DataServicesFactory.GetCommonDataservice().SaveSystemConfiguration(Me)
        End Sub

        ''' <summary>
        ''' From here on the class holds only plain auto-properties. Nothing in it checks ranges,
        ''' fills defaults or keeps related flags consistent, so readers get exactly what the
        ''' service stored, and each value-type property of a new instance holds its type's default
        ''' (0, False) until set.
        ''' </summary>
        Public Property ActiveNumberOfDaysPriceSurvey As Integer
        Public Property AidtoCountiesSupportFromEmailAddress As String
        Public Property AidtoCountiesSupportToEmailAddress As String
        Public Property AlertBloodworkDueDate As Integer
        Public Property AllocatetoFood As Boolean
        Public Property AllocatetoNSA As Boolean
        Public Property AllowAdditionalFormula As Boolean
        Public Property AllowAlternateFunding As Boolean
        Public Property AllowBreastPumpIssuanceForPregnantWomen As Boolean
        Public Property AllowDuplicateIndividualLinking As Boolean
        Public Property AllowInternalAuthentication As Boolean
        Public Property AllowLocalHolidays As Boolean
        Public Property AllowPeerCounselingPregnantWomen As Boolean
        Public Property AnthropometricCutOffDays As Integer
        Public Property ApplicationExpiryDays As Integer
        Public Property ApplyPeerGroupDelay As Integer
        Public Property AssignHighRisks As Boolean
        Public Property AutomatedWICStaffRoleFTEDataload As Boolean
        Public Property BankingProvider As Integer
        Public Property BatchProcessFailureRecipient As String
        Public Property BioChemicalCutOffDays As Integer
        Public Property BreastfeedingWoman As String
        Public Property CanIncreaseFormulaMidMonth As Boolean
        Public Property CanIssueFromFormulaWarehouse As Boolean
        Public Property CardIssuancesCount As Integer
        Public Property CaseloadAllocateDirectToClinic As Boolean
        ''' <summary>
        ''' Held as an Integer, so it cannot keep leading zeros and is limited to 2,147,483,647,
        ''' unlike the String FMCheckAccountNumber and CheckRoutingNumber. For example, 0012345
        ''' stored here reads back as 12345.
        ''' </summary>
        Public Property CheckAccountNumber As Integer
        Public Property CheckBlockLength As Integer
        ''' <summary>
        ''' A String, so any leading zeros survive as entered.
        ''' </summary>
        Public Property CheckRoutingNumber As String
        Public Property Child As String
        Public Property ClinicDashboardRefreshSeconds As Integer
        Public Property CollectLeadTest As Boolean
        ''' <summary>
        ''' Nullable: Nothing means no value was stored, which is distinct from 0, so readers must
        ''' test HasValue before using Value.
        ''' </summary>
        Public Property ComplianceBuyRedeemedSearchMonths As Integer?
        Public Property ContractExpirationExpiresViolations As Boolean
        Public Property ContractExpiresInDays As Integer
        Public Property CustomSpellCheckDictionaryPaths As String
        Public Property DaysInAdvance As Integer
        Public Property DedicatedAbove50PctPeerGroupID As Integer
        Public Property DefaultSenderEmailAddress As String
        Public Property DetectDoranScales As Boolean
        Public Property DetectHealthOMeter As Boolean
        Public Property DetectSecaFlash101 As Boolean
        Public Property DuplicateAppointmentsRestrictionNumberOfDays As Integer
        Public Property EbtAuthenticationTimeout As Integer
        Public Property EbtCardIssuerIdentificationNumbers As String
        Public Property EbtCardNumberLength As Integer
        ''' <summary>
        ''' Nothing here means no offset was stored. Code that adds it to a time must decide whether
        ''' Nothing counts as zero.
        ''' </summary>
        Public Property EBTDateTimeOffset As Integer?
        ''' <summary>
        ''' Nothing means no maximum was stored, which is not the same as a maximum of 0.
        ''' </summary>
        Public Property EBTMaximumACHAmount As Decimal?
        Public Property EBTStateFIPSCode As Integer
        Public Property EBTSystemCityMaxLength As Integer
        Public Property EBTSystemStreetAddress1MaxLength As Integer
        Public Property EBTSystemStreetAddress2MaxLength As Integer
        Public Property EEOLink As String
        Public Property EmailDaysInAdvance As Integer
        Public Property EMailFromAddress As String
        Public Property EnablePendingList As Boolean
        Public Property ENELink As String
        ''' <summary>
        ''' Typed as DayOfWeek, so a stored number maps by that enum: 0 is Sunday through 6 for
        ''' Saturday. For example, 3 reads back as Wednesday.
        ''' </summary>
        Public Property EnvironmentalHealthLabExecutionDay As DayOfWeek
        Public Property ExamineFMFunds As Boolean
        Public Property ExceptionPercentage As Decimal
        Public Property FIExpiresafterDays As Integer
        Public Property FinancialDayOfMonth As Integer
        ''' <summary>
        ''' Nullable(Of Integer) is the same type as Integer?, so Nothing again means unset.
        ''' </summary>
        Public Property FirstProbationAlertDays As Nullable(Of Integer)
        Public Property FMAdminExceptionPercentage As Decimal
        Public Property FMAdminStandardPercentage As Decimal
        Public Property FMCheckAccountNumber As String
        Public Property FMCheckRoutingNumber As String
        ''' <summary>
        ''' Nothing means no contract end date was stored.
        ''' </summary>
        Public Property FMContractEndDate As Date?
        Public Property FMEBTIssuerID As String
        Public Property FMEBTNumLength As Integer
        ''' <summary>
        ''' This flag and FMEndDateTypeSelection_YearInterval are separate Booleans. No rule in this
        ''' class keeps exactly one of them True, so both, or neither, may come back from the
        ''' service.
        ''' </summary>
        Public Property FMEndDateTypeSelection_EndDate As Boolean
        Public Property FMEndDateTypeSelection_YearInterval As Boolean
        ''' <summary>
        ''' Nullable partners of the two selection flags above; either may be Nothing whichever flag
        ''' is set.
        ''' </summary>
        Public Property FMExpirationyearInterval As Integer?
        Public Property FMExpiresafterDays As Integer?
        Public Property FMFoodExceptionPercentage As Decimal
        Public Property FMFoodStandardPercentage As Decimal
        ''' <summary>
        ''' As with the end-date selection, this flag and FMIssuanceMethod_Checks are independent
        ''' Booleans with no rule linking them here.
        ''' </summary>
        Public Property FMIssuanceMethod_Booklets As Boolean
        Public Property FMIssuanceMethod_Checks As Boolean
        ''' <summary>
        ''' These three FMType flags are independent; any combination, including all False, can be
        ''' stored.
        ''' </summary>
        Public Property FMType_Farmer As Boolean
        Public Property FMType_Market As Boolean
        Public Property FMType_RoadsideStand As Boolean
        ''' <summary>
        ''' Both bounds are nullable and nothing here checks that the minimum does not exceed the
        ''' maximum.
        ''' </summary>
        Public Property FoodBasketAnalysisMaximumDaysToAnalyze As Integer?
        Public Property FoodBasketAnalysisMinimumDaysRequired As Integer?
        Public Property FoodExceptionPercentage As Decimal
        Public Property FoodStandardPercentage As Decimal
        Public Property FoodThreshold As Decimal
        Public Property ForcePayVoidReasonID As Integer
        Public Property GeographicAreaStates As String
        Public Property HiddenMARPeerGroupID As Integer
        Public Property HighRiskExpirationDays As Integer
        Public Property IFVToCVVInfantSubstitutionValue As Decimal
        Public Property ImmunizationIntegrated As Boolean
        Public Property IncludeActualInGrossObligationEstimate As Boolean
        Public Property Infant As String
        Public Property InitialCertificationFileName As String
        Public Property IsCalculateNTEforFIType As Boolean
        Public Property IsChildHCControlRequired As Boolean
        Public Property IsDedicatedAbove50PctPeerGroup As Boolean
        ''' <summary>
        ''' IsEBTEnabled, IsFullyEBT and IsFMEBT are separate flags; this class enforces no relation
        ''' among them.
        ''' </summary>
        Public Property IsEBTEnabled As Boolean
        Public Property IsExemptSpecialorMedicalFood As Boolean
        Public Property IsFMBooklets As Boolean
        Public Property IsFMChecks As Boolean
        Public Property IsFMEBT As Boolean
        Public Property IsFullyEBT As Boolean
        Public Property IsIgnoreJun30 As Boolean
        Public Property IsImmunizationConsentRequired As Boolean
        Public Property IsLocalAgencyOfCMP As Boolean
        Public Property IsManualTemplateSelected As Boolean
        Public Property IsMasterCalendarSlotPurgeEnabled As Boolean
        Public Property IsMidmonthInvoice As Boolean
        Public Property IsMilitaryStatusVisible As Boolean
        Public Property IsMonthBasedIssuanceCycle As Boolean
        Public Property IsNonWicAppointmentType As Boolean
        Public Property IsPeerGroupEvaluationCompleteTimeFrame As Boolean
        Public Property IsPeerGroupEvaluationPartialTimeFrame As Boolean
        Public Property IsPerctRecordCount As Boolean
        Public Property IsPriceSurveyNTEVisible As Boolean
        Public Property IsSanctionPoints As Boolean
        Public Property IsSSNVisible As Boolean
        Public Property IsStandardPackageSelected As Boolean
        Public Property IssuanceFrequency As Integer
        Public Property IsSubcategoryLevelPriceSurvey As Boolean
        Public Property IsSuggestDefaultFormulaAmount As Boolean
        Public Property IsVoidFIAfterForcePay As Boolean
        Public Property IsYearInterval As Boolean
        Public Property LastUpdatedByUser As String
        Public Property LastUpdatedDate As Date?
        ''' <summary>
        ''' May be Nothing even when IsMasterCalendarSlotPurgeEnabled is True; nothing here ties the
        ''' two together.
        ''' </summary>
        Public Property MasterCalendarSlotPurgeDays As Integer?
        Public Property MaxAmountPerInvestigation As Decimal
        Public Property MaxAmountPerViolation As Decimal
        Public Property MaximmumNoOfAppointmentCancellatationAllowedForParticipants As Integer
        Public Property MaximmumNoOfAppointmentRescheduleAllowedForParticipants As Integer
        Public Property MaximumAppointmentSearchInDays As Integer
        Public Property MaximumDaysGracePriceSurveyResubmissionAllowed As Integer
        Public Property MaximumNumberofFoodItemsAllowedPerCheck As Integer
        Public Property MaximumNumberOfForcePayments As Integer
        Public Property MaximumNumberOfLinesAllowedPerCheck As Integer
        Public Property MaxMedicalDocumentationDurationInMonths As Integer
        Public Property MaxMilkSubstitutionC1 As Decimal
        Public Property MaxMilkSubstitutionC25 As Decimal
        Public Property MaxMilkSubstitutionFP7 As Decimal
        Public Property MaxMilkSubstitutionWomen As Decimal
        ''' <summary>
        ''' Nothing means no size limit was stored, which differs from 0.
        ''' </summary>
        Public Property MaxPDFFileSizeKB As Integer?
        Public Property MaxPercentCMPIncrease As Integer
        Public Property MaxPercentCMPReduction As Integer
        Public Property MaxTrainingEventParticipantsPerVendor As Integer
        Public Property MedicalDocumentationDurationInMonths As Integer
        Public Property MessageVersion As String
        Public Property MinAgeInMonthsForIFVtoCVVInfantSubstitution As Integer
        Public Property MinimumPeerGroupDays As Integer
        Public Property MinimumWaitDaysToResubmitPriceSurvey As Integer
        Public Property MinStateMatchingFMAdminPercent As Decimal
        Public Property MissedInitialCertificationFileName As String
        Public Property MissedNutritionEducationFileName As String
        Public Property MonitoringPercent As Integer
        Public Property MultipleDisqualificationsImplementationId As Integer
        Public Property NCCaseloadCalculationHighMultiplier As Decimal
        Public Property NCCaseloadCalculationHighThreshold As Decimal
        Public Property NCCaseloadCalculationLowMultiplier As Decimal
        Public Property NCCaseloadCalculationLowThreshold As Decimal
        Public Property NewApplicantPriceAcceptanceMethodId As Integer
        ''' <summary>
        ''' Paired with NextPossibleAppointmentStartDateOffset below; nothing checks that the start
        ''' offset is not past the end offset.
        ''' </summary>
        Public Property NextPossibleAppointmentEndDateOffset As Integer
        Public Property NextPossibleAppointmentStartDateOffset As Integer
        Public Property NonBreastfeedingWoman As String
        Public Property NonDiscriminationLink As String
        Public Property NoOfDaysAfterApptToRemoveTelehealthData As Integer
        Public Property NoOfDaysAfterApptToRemoveTelehealthDocuments As Integer
        Public Property NoOfDaysBeforeRecertificationStarts As Integer
        Public Property NoOfMinutesBeforeApptToActivateVideoLink As Integer
        Public Property NSA2MIS As Decimal
        Public Property NSA2NSA As Decimal
        Public Property NsaBreakout As Boolean
        Public Property NSAExceptionPercentage As Decimal
        Public Property NSAStandardPercentage As Decimal
        Public Property NSAThreshold As Decimal
        Public Property NumberActiveVendorSurveyForAssessment As Integer
        Public Property NumberOfDaysPriorToFDTS As Integer
        Public Property NumberOfDaysToAppeal As Integer
        ''' <summary>
        ''' Both reopen windows are nullable, so Nothing and 0 are distinct stored states.
        ''' </summary>
        Public Property NumberOfDaysToReopenAMonitoringVisit As Integer?
        Public Property NumberOfDaysToReopenAnInventorySurvey As Integer?
        Public Property NutritionEducationFileName As String
        Public Property OnlineNutritionEducationLink As String
        Public Property OverPayDaysDue As Integer
        Public Property PastWICSaleInMonth As Integer
        Public Property PendingIdentityProof As Boolean
        Public Property PendingIncomeProof As Boolean
        Public Property PendingPregnancyProof As Boolean
        Public Property PendingResidencyProof As Boolean
        Public Property PercentHighRisk As String
        Public Property PercentUsedforPunitiveAmount As Integer
        Public Property PhalconIntegrated As Boolean
        Public Property PlaceCAPOrderInAdvanceDays As Integer?
        ''' <summary>
        ''' A plain Integer, so it has no unset state and holds 0 until set, unlike the nullable
        ''' WebProxyPortNumber.
        ''' </summary>
        Public Property PortNumber As Integer
        Public Property PregnantWoman As String
        Public Property PriceSurveyEffectiveDateMaxDaysInFuture As Integer
        Public Property PriceSurveyResubmissionMonths As Integer?
        Public Property PriceSurveyResubmissionsAllowed As Integer
        Public Property PrivacyPolicyLink As String
        Public Property Probationable As Boolean
        ''' <summary>
        ''' Same type as Integer?, so it may be Nothing when no end was stored, as with the
        ''' probation alert days around it.
        ''' </summary>
        Public Property ProbationEndDays As Nullable(Of Integer)
        Public Property ProgramCharacteristicsStatus As String
        Public Property ProgramCharacteristicsYear As String
        Public Property ProrationTypeID As Integer
        Public Property PurchasesCount As Integer
        Public Property RegionalAreaName As String
        Public Property RequireApprovalForUserRoleAssignmentProcess As Boolean
        Public Property RequireBiochemical As Boolean
        Public Property RequireBioWhenNotPresent As Boolean
        Public Property RequiredUpperCase As Boolean
        Public Property RequireEmployeeConflictOfInterest As Boolean
        Public Property RequireHtWtWhenNotPhysicalyPresent As Boolean
        Public Property RequirePregnancyProof As Boolean
        Public Property RequireProofofMultipleGestation As Boolean
        Public Property RequireSourceOfDrinkingWater As Boolean
        Public Property RequireSourceOfInformationForWIC As Boolean
        Public Property RequireVendorConflictOfInterest As Boolean
        Public Property RestrictVendorManagementToLocalAgencies As Boolean
        Public Property ResultsFileName As String
        Public Property ReviewPeriodMonths As Integer
        Public Property RoutineMonitoringVisitReviewLength As Integer
        Public Property RoutineMonitoringVisitReviewPeriods As Integer
        Public Property SanctionPointDisqualificationThreshold As Integer
        Public Property SanctionPointLifetimeDays As Integer
        Public Property SecondProbationAlertDays As Nullable(Of Integer)
        ''' <summary>
        ''' Nothing means no grace period was stored, which code reading it must tell apart from 0
        ''' minutes.
        ''' </summary>
        Public Property SecurityPermissionsGracePeriodMinutes As Integer?
        Public Property SelectedDay As Integer
        Public Property SelectedMonth As String
        Public Property SelectedSigPadType As String
        Public Property ShowActiveRecords As Boolean
        Public Property SMSDaysInAdvance As Integer
        Public Property SMTPIPaddress As String
        Public Property StandardPercentage As Decimal
        Public Property StateAccountingFinanceFromEmailAddress As String
        Public Property StateAccountingFinanceToEmailAddress As String
        Public Property StateFileName As String
        ''' <summary>
        ''' Nullable, unlike EBTStateFIPSCode, which is a plain Integer and reads 0 when unset.
        ''' </summary>
        Public Property StateFipsCode As Nullable(Of Integer)
        Public Property StatewideAveragePerUPCComparedToCategory As Decimal
        Public Property SuppressEBTProcessingOfVendorOperationalBatchFile As Boolean
        Public Property SuppressEBTTransmissionOfBankingInformation As Boolean
        Public Property SuppressEBTUnlockPIN As Boolean
        Public Property SystemTitle As String
        Public Property TargetFoodExpensePercent As Decimal
        Public Property TargetNsaAdminPercent As Decimal
        Public Property TargetNsaBreastfeedingPercent As Decimal
        Public Property TargetNsaNutEdPercent As Decimal
        Public Property TargetStateToFederalParticipantCostPercent As Decimal
        Public Property TechnicalSupportEmail As String
        Public Property TelehealthNortariaRegisterLink As String
        Public Property TermOfUseLink As String
        Public Property TormevoReleaseSourceLocation As String
        Public Property UseRegionalArea As Boolean
        Public Property UtilizeAttestation As Boolean
        Public Property UtilizeEndofTheMonthForCertEndDate As Boolean
        Public Property UtilizeFM As Boolean
        Public Property VendorAnnualTrainingDueDays As Integer
        ''' <summary>
        ''' Nothing means no vendor contract end date was stored.
        ''' </summary>
        Public Property VendorContractEndDate As Date?
        ''' <summary>
        ''' Nullable like VendorReauthorizeDaysThreshold below; a reader must choose what Nothing
        ''' means before comparing.
        ''' </summary>
        Public Property VendorDisqualificationDaysEndingThreshold As Integer?
        Public Property VendorExpirationYearInterval As Integer
        Public Property VendorGuidanceLink As String
        Public Property VendorMandatoryTrainingDueDays As Integer
        Public Property VendorOpenInvestigationMaximumDays As Integer
        Public Property VendorPortalAppInstructionUploadVendorForms As String
        Public Property VendorPortalApplicationSubmittedMessage As String
        Public Property VendorPortalAppUploadVendorForms As Boolean
        Public Property VendorPortalPriceSurveyDisabled As Boolean
        Public Property VendorReauthorizeDaysThreshold As Integer?
        Public Property VendorSlotUsage As Boolean
        Public Property View2to20GrowthCharts As Boolean
        Public Property ViolationReviewPeriodDefinitionId As Integer
        Public Property WebProxyAddress As String
        ''' <summary>
        ''' Nullable, so an absent proxy port reads as Nothing rather than 0, which differs from how
        ''' PortNumber behaves.
        ''' </summary>
        Public Property WebProxyPortNumber As Integer?
        ''' <summary>
        ''' Stored independently of WeeksGestationPreTermCutoff below; nothing here checks that the
        ''' cutoff is lower than this value.
        ''' </summary>
        Public Property WeeksGestationFullTerm As Integer
        Public Property WeeksGestationPreTermCutoff As Integer
        ''' <summary>
        ''' Short?, so a stored value must fit in -32768 to 32767, and Nothing means no ID was
        ''' stored. The same holds for WICMISSystemID.
        ''' </summary>
        Public Property WICEBTSystemID As Short?
        ''' <summary>
        ''' Kept as a String, not a Guid, so nothing here checks its format.
        ''' </summary>
        Public Property WICHealthGUID As String
        Public Property WICMISSystemID As Short?

    End Class

End Namespace
