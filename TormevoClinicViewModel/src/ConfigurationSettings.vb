' Holds configuration values for a settings screen as private backing fields, exposed through
' bindable properties on a partial class derived from ViewModelBase. Nearly every setter follows
' one sequence: return early when the new value equals the stored one, store it, call
' SetPageDirty(True) to record an unsaved edit, then call RaisePropertyChanged with the property's
' name so bound views refresh. A few setters depart from this. Some store without marking the page
' dirty or notifying, one converts a percentage to a fraction, and one switches off a dependent
' flag. SelectedMonth and SelectedDay work as a pair: choosing a month rebuilds the CalendarDays
' list and resets the day, so a day is then picked from the refreshed list.
Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.Framework
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Clinic.ViewModel.Messaging
Imports System.Linq
Imports Tormevo.Clinic.ViewModel.ConfigurationSettingsPrintout
Imports Tormevo.Model.Lookup
Imports System.Threading.Tasks

Partial Public Class ConfigurationSettings
    Inherits ViewModelBase

    Private Const numberOfDaysToAppealLowerLimit As Integer = 15
    Private m_NumberActiveVendorSurveyForAssessment As Integer
    Private m_ActiveNumberOfDaysPriceSurvey As Integer
    ''' <summary>
    ''' The property below reads and writes this field only in fractional form, so code that reads
    ''' the field directly gets the fraction, while code that reads the property gets the percent.
    ''' </summary>
    Private m_StatewideAveragePerUPCComparedToCategory As Decimal
    Private m_AuditInformation As String
    Private m_ApplicationExpiryDays As Integer
    Private m_RequiresAnthroWhenNotPresent As Boolean
    Private m_RequiresBiochemical As Boolean
    Private m_RequiresBioWhenNotPresent As Boolean

    'Start TF - 5058 [ADD]
    Private m_PendingPregnancyProof As Boolean
    Private m_PendingIdentityProof As Boolean
    Private m_PendingResidencyProof As Boolean
    Private m_PendingIncomeProof As Boolean
    'End TF - 5058 [ADD]
    Private m_RequirePregnancyProof As Boolean
    Private m_RequiresProofOfMultipleGestation As Boolean
    Private m_IsChildHCRequired As Boolean
    Private m_ApplyPeerGroupDelay As Integer
    Private m_PastWICSaleInMonth As Integer
    Private m_PercentUsedforPunitiveAmount As Integer
    Private m_MinimumPeerGroupDays As Integer
    Private m_DefaultSenderEmailAddress As String
    Private m_ProrationType As String
    Private m_ProrationTypeID As Integer
    Private m_NewApplicantPriceAcceptanceMethod As Lookup.NewApplicantPriceAcceptanceMethod
    Private m_NewApplicantPriceAcceptanceMethods As IList(Of Lookup.NewApplicantPriceAcceptanceMethod)
    Private m_CollectLeadTest As Boolean

    Private m_AnthropometricCutOffDays As Integer
    Private m_IsSuggestDefaultFormulaAmount As Boolean
    Private m_IsMonthBasedIssuanceCycle As Boolean
    Private m_CanIncreaseFormulaMidMonth As Boolean
    Private m_BioChemicalCutOffDays As Integer

    Private m_CheckPrinterName As String
    Private m_CheckPrinterTray As Integer
    Private m_CheckFarmersMarketPrinterTray As Integer
    Private m_CheckCashValueBenefitsPrinterTray As Integer
    Private m_CheckAccountNumber As Integer
    Private m_CheckRoutingNumber As String
    Private m_CheckBlockLength As Integer

    Private m_MaximumNumberofFoodItemsAllowedPerCheck As Integer  ''' Max Food Items Per Check ''
    Private m_MaximumNumberOfLinesAllowedPerCheck As Integer ''New maximum number of "lines" option for whole foods

    Private m_NoOfDaysBeforeRecertificationStarts As Integer
    Private m_BankingProvider As Integer

    Private m_VendorSlotUsage As Boolean
    Private m_IsDedicatedAbove50PctPeerGroup As Boolean
    Private m_PeerGroups As List(Of PeerGroupFilterItem)
    Private m_SelectedPeerGroup As PeerGroupFilterItem

    Private m_PeerGroupsWithMAR As List(Of PeerGroupFilterItem)
    Private m_SelectedMARPeerGroup As PeerGroupFilterItem

    Private m_IsPriceSurveyNTEVisible As Boolean
    Private m_VendorExpirationyearInterval As Integer?
    Private m_PriceSurveyEffectiveDateMaxDaysInFuture As Integer
    Private m_RoutineMonitoringVisitReviewPeriods As Integer
    Private m_RoutineMonitoringVisitReviewLength As Integer

    ''Min Waiting days needed before recording a new price....(instead from survey recaordings)
    Private m_MinimumWaitDaysToResubmitPriceSurvey As Integer

    ''Grace period for resubmitting PriceSurvey
    Private m_MaximumDaysGracePriceSurveyResubmissionAllowed As Integer
    Private m_PriceSurveyResubmissionsAllowed As Integer

    Private m_IssuanceFrequency As Lookup.IssuanceFrequency
    Private m_IssuanceFrequencies As IList(Of Lookup.IssuanceFrequency)
    Private m_RequiredUpperCase As Boolean

    Private m_IsFMBooklets As Boolean

    Private m_IsPeerGroupEvaluationPartialTimeFrame As Boolean
    Private m_IsPeerGroupEvaluationCompleteTimeFrame As Boolean

    Private m_IsVoidFIAfterForcePay As Boolean
    Private m_ForcePayVoidReasons As IList(Of FIVoidReason)
    Private m_SelectedVoidReason As FIVoidReason
    Private m_MaximumNumberOfForcePayments As Integer

    Private m_HighHealthRiskRedemption As Decimal
    Private m_ConsecutiveCheckNumbers As Decimal
    Private m_ExcessiveNumberOfCheckErrors As Decimal
    Private m_RecordedInvestigations As Decimal
    Private m_NewVendor As Decimal
    Private m_MonitoringVisitIssues As Decimal
    Private m_VendorWithSanctions As Decimal
    Private m_HighShelfPricesInPeerGroup As Decimal
    Private m_MissedTraining As Decimal
    Private m_TotalHighRiskAssessment As Decimal
    Private m_IsLocalAgencyOfCMP As Boolean
    Private m_MaxAmountPerInvestigation As Decimal
    Private m_MaxAmountPerViolation As Decimal
    'TF 6098 New Vendor Page
    Private m_IsSanctionPoints As Boolean
    Private m_ReviewPeriodMonths As Integer
    ' Vendor Violation page changes
    Private m_SanctionPointDisqualificationThreshold As Integer
    Private m_SanctionPointLifetimeDays As Integer

    Private m_NumberOfDaysToAppeal As Integer
    Private m_StateFipsCode As Integer?
    Private m_EBTStateFIPSCode As Integer
    Private m_OnlineNutritionEducationLink As String
    ''' <summary>
    ''' Written by WICHealthGUID with no equality check, dirty flag or notification, unlike most
    ''' fields here.
    ''' </summary>
    Private m_WICHealthGUID As String
    ''' <summary>
    ''' This field and the year field below are stored by setters that skip SetPageDirty and
    ''' RaisePropertyChanged.
    ''' </summary>
    Private m_ProgramCharacteristicsStatus As String
    Private m_ProgramCharacteristicsYear As String

    Private m_ContractExpirationExpiresViolations As Boolean
    Private m_IsNonWicAppointmentType As Boolean
    Private m_ViolationReviewPeriodDefinition As Lookup.ViolationReviewPeriodDefinition
    Private m_ViolationReviewPeriodDefinitions As IList(Of Lookup.ViolationReviewPeriodDefinition)

    Private m_MultipleDisqualificationsImplementation As Lookup.MultipleDisqualificationsImplementation
    Private m_MultipleDisqualificationsImplementations As IList(Of Lookup.MultipleDisqualificationsImplementation)
    Private m_TargetFoodExpensePercent As Decimal
    Private m_TargetNsaAdminPercent As Decimal
    Private m_TargetNsaNutEdPercent As Decimal
    Private m_TargetNsaBreastfeedingPercent As Decimal
    Private m_TargetStateToFederalParticipantCostPercent As Decimal
    Private m_NsaBreakout As Boolean
    Private m_UseRegionalArea As Boolean
    Private m_RegionalAreaName As String
    Private m_CaseloadAllocateDirectToClinic As Boolean
    Private m_NCCaseloadCalculationLowThreshold As Decimal
    Private m_NCCaseloadCalculationHighThreshold As Decimal
    Private m_NCCaseloadCalculationLowMultiplier As Decimal
    Private m_NCCaseloadCalculationHighMultiplier As Decimal
    Private m_IsFMChecks As Boolean
    Private m_IsStandardPackageSelected As Boolean
    Private m_IsManualTemplateSelected As Boolean
    Private m_IsImmunizationConsentRequired As Boolean

    'MAR Important - 1
    Private m_LowVarianceInPrice As Decimal
    Private m_LowVarianceComparedToMaximum As Decimal
    'MAR Possible - 2
    Private m_LargePercentAtSamePrice As Decimal
    Private m_HighVarianceInFormulaPrice As Decimal
    'MAR Possible - 2 [Peer Group]
    Private m_HighAveragePriceInPeerGroup As Decimal
    'MAR Important - 1 [MAR Average calculation]
    Private m_HighAveragePriceComparedToMAR As Decimal
    'MAR Possible - 2
    Private m_RedeemedPriceHigherThanListPrice As Decimal
    Private m_LargePercentOfHighPricedChecks As Decimal
    'MAR Important - 1
    Private m_HighVolumeOfWICBusiness As Decimal
    'MAR Possible - 2
    Private m_LowVolumeOfWICBusiness As Decimal
    'MAR Important  - 1
    Private m_VolumeOfWICBusiness As Decimal
    'MAR Important - 1
    Private m_InappropiateVolumeChange As Decimal
    'MAR Possible - 2
    Private m_LargeIncreaseInVolumeOverTime As Decimal
    Private m_LargePercentOfGeographicAreaWICBusiness As Decimal
    Private m_LargeWICToTotalSalesRatio As Decimal
    Private m_HighWICToSNAPRatio As Decimal
    Private m_LargeWICPlusSNAPToTotalSalesRatio As Decimal
    Private m_MultipleParticipantComplaints As Decimal
    'MAR Important - 1
    Private m_CountOfSalesOutsideServiceArea As Decimal
    'MAR Possible - 2
    Private m_TotalSalesOutsideServiceArea As Decimal

    Private m_FIExpiresafterDays As Integer
    Private m_NumberOfDaysPriorToFDTS As Integer
    Private m_HighRiskExpirationDays As Integer
    Private m_RequireSourceOfDrinkingWater As Boolean
    Private m_RequireVendorConflictOfInterest As Boolean
    Private m_RequireEmployeeConflictOfInterest As Boolean
    Private m_RequireSourceOfInformationForWIC As Boolean
    Private m_StandardPercentage As Decimal
    Private m_ExceptionPercentage As Decimal
    Private m_NSA2NSA As Decimal
    Private m_NSA2MIS As Decimal
    Private m_FinancialDayOfMonth As Integer

    Private m_TormevoReleaseSourceLocation As String
    Private m_EnablePendingList As Boolean
    Private m_DuplicateAppointmentsRestrictionNumberOfDays As Integer

    Private m_DetectDoranScales As Boolean
    Private m_DetectSecaFlash101 As Boolean
    Private m_DetectHealthOMeter As Boolean

    Private m_IsIgnoreJun30 As Boolean
    'Next Possible Appointment Date
    Private m_NextPossibleAppointmentStartDateOffset As Integer
    Private m_NextPossibleAppointmentEndDateOffset As Integer
    Private m_MaximumAppointmentSearchInDays As Integer
    'Certification Tab
    Private m_IsMidmonthInvoice As Boolean
    Private m_ContractExpiresInDays As Integer
    Private m_WeeksGestationPreTermCutoff As Integer
    Private m_WeeksGestationFullTerm As Integer
    Private m_AllowBreastPumpIssuanceForPregnantWomen As Boolean

    ' PCC only
    Private m_AllowPeerCounselingPregnantWomen As Boolean
    Private m_AlertBloodworkDueDate As Integer
    Private m_SelectedSigPadType As String

    Private m_DaysInAdvance As Integer
    Private m_EmailDaysInAdvance As Integer ''139075
    Private m_SMSDaysInAdvance As String
    Private m_EMailFromAddress As String

    Private m_InitialCertificationFileName As String
    Private m_MissedInitialCertificationFileName As String
    Private m_NutritionEducationFileName As String
    Private m_MissedNutritionEducationFileName As String
    Private m_StateFileName As String
    Private m_ResultsFileName As String
    Private m_RequireApprovalForUserRoleAssignmentProcess As Boolean
    Private m_AutomatedWICStaffRoleFTEDataload As Boolean

    Private m_AllowInternalAuthentication As Boolean

    Private m_SecurityPermissionsGracePeriodMinutes As Integer?

    ' Auto-refresh clinic dashboard time interval
    Private m_ClinicDashboardRefreshSeconds As Integer

    Private m_StateCertificationFunctionOrders As ObservableCollection(Of ClinicFunctionOrder)
    Private m_SelectedCertificationNavPage As ClinicFunctionOrder

    Private m_IsEBTEnabled As Boolean
    Private m_IsFullyEBT As Boolean

    Private m_IsCalculateNTEforFIType As Boolean
    Private m_PurchasesCount As Integer
    Private m_CardIssuancesCount As Integer
    Private m_CardDeactivationsCount As Integer
    Private m_CardReplacementsCount As Integer

    ''' <summary>
    ''' Nullable, so "no value" and 0 are separate states, and the setters treat a move between them
    ''' as a change.
    ''' </summary>
    Private m_WICEBTSystemID As Short?
    Private m_WICMISSystemID As Short?
    Private m_MessageVersion As String

    'New Settings
    Private m_MaximmumNoOfAppointmentCancellatationAllowedForParticipants As Integer
    Private m_MaximmumNoOfAppointmentRescheduleAllowedForParticipants As Integer
    Private m_PrivacyPolicyLink As String
    Private m_TermOfUseLink As String
    Private m_NonDiscriminationLink As String
    Private m_EEOLink As String
    Private m_ENELink As String
    Private m_VendorGuidanceLink As String
    Private m_TelehealthNortariaRegisterLink As String

    Private m_MonitoringPercent As Integer

    Private m_FFYFormatedSchedule As String
    Private m_FFYSchedule As DateTime
    ''' <summary>
    ''' Holds the month name exactly as set; the name decides how many entries m_CalendarDays gets.
    ''' </summary>
    Private m_SelectedMonth As String
    ''' <summary>
    ''' Becomes 0 whenever the month changes. Days picked afterwards come from CalendarDays, which
    ''' starts at 1.
    ''' </summary>
    Private m_SelectedDay As Integer

    Private m_EnvironmentalHealthLabExecutionDay As DayOfWeek

    Private m_IncludeActualInGrossObligationEstimate As Boolean

    Private m_AllocatetoFood As Boolean
    Private m_AllocatetoNSA As Boolean
    Private m_FoodStandardPercentage As Decimal
    Private m_FoodExceptionPercentage As Decimal
    Private m_NSAStandardPercentage As Decimal
    Private m_NSAExceptionPercentage As Decimal
    Private m_FMAdminStandardPercentage As Decimal
    Private m_FMAdminExceptionPercentage As Decimal
    Private m_FMFoodStandardPercentage As Decimal
    Private m_FMFoodExceptionPercentage As Decimal

    Private m_DisplayYearStart As DateTime
    Private m_DisplayYearEnd As DateTime
    Private m_AreHolidaysRemoved As Boolean
    Private m_Holidays As ObservableCollection(Of StateHolidayVM)

    Private m_AllowLocalHolidays As Boolean

    Private m_PhalconIntegrated As Boolean

    Private m_VisibleOnlyforZendadex As Boolean
    Private m_ShowActiveRecords As Boolean
    Private m_UtilizeEndofTheMonthForCertEndDate As Boolean

    Private m_AllowDuplicateIndividualLinking As Boolean

    Private m_IsYearInterval As Boolean

    Private m_VendorContractEndDate As Date?
    Private m_ImmunizationIntegrated As Boolean

    Private m_BatchProcessFailureRecipient As String

    Private m_NumberOfDaysToReopenAMonitoringVisit As Integer
    Private m_NumberOfDaysToReopenAnInventorySurvey As Integer

    Private m_EBTDateTimeOffset As Integer?
    Private m_EBTMaximumACHAmount As Decimal?
    Private m_NoOfMinutesBeforeApptToActivateVideoLink As Integer
    Private m_NoOfDaysAfterApptToRemoveTelehealthData As Integer
    Private m_NoOfDaysAfterApptToRemoveTelehealthDocuments As Integer
    Private m_IsFMEBT As Boolean
    Private m_FMEBTIssuerID As String
    Private m_FMEBTNumLength As Integer
    Private m_VendorAnnualTrainingDueDays As Integer
    Private m_VendorMandatoryTrainingDueDays As Integer
    Private m_AllowAlternateFunding As Boolean
    ''' <summary>
    ''' Forced to False when AllowAlternateFunding is turned off, so it can only stay True while
    ''' that flag is True.
    ''' </summary>
    Private m_AllowAdditionalFormula As Boolean


    Private m_EbtAuthenticationTimeout As Integer
    Private m_EbtCardNumberLength As Integer
    Private m_EbtCardIssuerIdentificationNumbers As String
    Private m_StateAccountingFinanceFromEmailAddress As String
    Private m_StateAccountingFinanceToEmailAddress As String
    Private m_AidtoCountiesSupportFromEmailAddress As String
    Private m_AidtoCountiesSupportToEmailAddress As String
    Private m_UtilizeAttestation As Boolean
    Private m_VendorPortalAppInstructionUploadVendorForms As String
    Private m_VendorPortalAppUploadVendorForms As Boolean
    ''Added UID
    Private m_OverPayDaysDue As Integer
    Private m_VendorOpenInvestigationMaximumDays As Integer

    Private m_FirstProbationAlertDays As Integer?
    Private m_SecondProbationAlertDays As Integer?
    Private m_ProbationEndDays As Integer?
    Private m_Probationable As Boolean
    Private m_MaxPercentCMPReduction As Integer
    Private m_MaxPercentCMPIncrease As Integer
    Private m_AssignHighRisks As Boolean
    Private m_View2to20GrowthCharts As Boolean

    Private m_MaxTrainingEventParticipantsPerVendor As Integer

    Private m_NSAThreshold As Decimal
    Private m_FoodBasketAnalysisMinimumDaysRequired As Integer
    Private m_FoodBasketAnalysisMaximumDaysToAnalyze As Integer
    Private m_FoodThreshold As Decimal

    Private m_MedicalDocumentationDurationInMonths As Integer
    Private m_MaxMedicalDocumentationDurationInMonths As Integer

    Private m_MinAgeInMonthsForIFVtoCVVInfantSubstitution As Integer
    Private m_IFVtoCVVInfantSubstitutionValue As Decimal

    Private m_MaxMilkSubstitutionC1 As Decimal
    Private m_MaxMilkSubstitutionC25 As Decimal
    Private m_MaxMilkSubstitutionWomen As Decimal
    Private m_MaxMilkSubstitutionFP7 As Decimal

    Private m_CustomSpellCheckDictionaryPaths As String

    Private m_GeographicAreaStates As String

    Private m_MinStateMatchingFMAdminPercent As Decimal

    Private m_SystemTitle As String

    Private m_ExamineFMFunds As Boolean

    Private m_IsUPCLevelPriceSurvey As Boolean

    Private m_IsPerctRecordCount As Boolean 'HHS 20503
    '' State Exempt special or medical food from being approved if prohibited by legal restriction
    Private m_IsExemptSpecialorMedicalFood As Boolean
    Private m_PercentHighRisk As String

    Private m_PregnantWoman As String
    Private m_BreastfeedingWoman As String
    Private m_NonBreastfeedingWoman As String
    Private m_Infant As String
    Private m_Child As String

    Private m_SMTPIPaddress As String
    Private m_PortNumber As Integer

    Private m_WebProxyAddress As String
    Private m_WebProxyPortNumber As Integer?

    Private m_VendorReauthorizeDaysThreshold As Integer?
    Private m_VendorDisqualificationDaysEndingThreshold As Integer?

    Private m_RestrictVendorManagementToLocalAgencies As Boolean

    ' StoreFront-Farmers’ Market-Related Settings
    Private m_chkUtilizeFM As Boolean
    Private m_chkFMType_Farmer As Boolean
    Private m_chkFMType_Market As Boolean
    Private m_chkFMType_RoadsideStand As Boolean
    Private m_rbFMEndDateTypeSelection_YearInterval As Boolean
    Private m_txtFMExpirationyearInterval As Integer?
    Private m_rbFMEndDateTypeSelection_EndDate As Boolean
    Private m_dpFMContractEndDate As DateTime?
    Private m_rbFMIssuanceMethod_Booklets As Boolean
    Private m_rbFMIssuanceMethod_Checks As Boolean
    Private m_FMCheckAccountNumber As String
    ''Permitted # Of Characters 
    Private m_FMCheckRoutingNumber As String
    Private m_FMExpiresafterDays As Integer?

    Private m_PriceSurveyResubmissionMonths As Integer?

    Private m_ComplianceBuyRedeemedSearchMonths As Integer?

    Private m_IsMasterCalendarSlotPurgeEnabled As Boolean
    Private m_MasterCalendarSlotPurgeDays As Integer?

    Private m_VendorPortalPriceSurveyDisabled As Boolean
    Private m_VendorPortalApplicationSubmittedMessage As String


    ''' <summary>
    ''' Object.Equals on strings compares content, case-sensitively. Nothing and an empty string are
    ''' not equal, so clearing a box from Nothing to "" still marks the page dirty.
    ''' </summary>
    Public Property TormevoReleaseSourceLocation As String
        Get
            Return m_TormevoReleaseSourceLocation
        End Get
        Set
            If (Object.Equals(m_TormevoReleaseSourceLocation, Value)) Then
                Return
            End If

            m_TormevoReleaseSourceLocation = Value
            SetPageDirty(True)
            RaisePropertyChanged("TormevoReleaseSourceLocation")
        End Set
    End Property

    ''' <summary>
    ''' Object.Equals boxes both Int32 values and compares them by value, so writing the current
    ''' number back is a no-op and leaves the dirty flag alone.
    ''' </summary>
    Public Property NumberActiveVendorSurveyForAssessment As Int32
        Get
            Return m_NumberActiveVendorSurveyForAssessment
        End Get
        Set(value As Int32)
            If Object.Equals(m_NumberActiveVendorSurveyForAssessment, value) Then Return
            m_NumberActiveVendorSurveyForAssessment = value
            SetPageDirty(True)
            RaisePropertyChanged("NumberActiveVendorSurveyForAssessment")
        End Set
    End Property

    ''' <summary>
    ''' This is the only property in this file that carries RequiredIntegerRange. The setter does no
    ''' range check of its own and stores any Int32, so any limit is applied by whatever reads the
    ''' attribute.
    ''' </summary>
    <RequiredIntegerRange>
    Public Property ActiveNumberOfDaysPriceSurvey As Int32
        Get
            Return m_ActiveNumberOfDaysPriceSurvey
        End Get
        Set(value As Int32)
            If Object.Equals(m_ActiveNumberOfDaysPriceSurvey, value) Then Return
            m_ActiveNumberOfDaysPriceSurvey = value
            SetPageDirty(True)
            RaisePropertyChanged("ActiveNumberOfDaysPriceSurvey")
        End Set
    End Property

    ''' <summary>
    ''' The getter multiplies by 100 and the setter divides by 100, so the view works in percent
    ''' while the field keeps the fraction.
    ''' </summary>
    Public Property StatewideAveragePerUPCComparedToCategory As Decimal
        Get
            ' The getter returns the percentage that was entered, scaled back from the stored
            ' fraction. Setting 25 makes this return 25, and writing 25 back stores 0.25 again.
            Return m_StatewideAveragePerUPCComparedToCategory * 100
        End Get
        Set(value As Decimal)
            ' The compare uses value / 100, the same form as the field. With 0.25 stored, entering
            ' 25 again gives 0.25 = 0.25 and returns without marking the page dirty. Decimal
            ' division stays exact for such inputs, for example 12.5 / 100 = 0.125.
            If (Object.Equals(m_StatewideAveragePerUPCComparedToCategory, value / 100)) Then
                Return
            End If

            m_StatewideAveragePerUPCComparedToCategory = (value / 100)
            SetPageDirty(True)
            RaisePropertyChanged("StatewideAveragePerUPCComparedToCategory")

        End Set
    End Property

    ''' <summary>
    ''' Plain integer setting: an equality check, then store, dirty flag and notification.
    ''' </summary>
    Public Property VendorAnnualTrainingDueDays As Integer
        Get
            Return m_VendorAnnualTrainingDueDays
        End Get
        Set(value As Integer)
            If Object.Equals(m_VendorAnnualTrainingDueDays, value) Then Return
            m_VendorAnnualTrainingDueDays = value
            SetPageDirty(True)


            RaisePropertyChanged("VendorAnnualTrainingDueDays")
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as VendorAnnualTrainingDueDays; the setter does not relate the two day counts
    ''' to each other.
    ''' </summary>
    Public Property VendorMandatoryTrainingDueDays As Integer
        Get
            Return m_VendorMandatoryTrainingDueDays
        End Get
        Set(value As Integer)
            If Object.Equals(m_VendorMandatoryTrainingDueDays, value) Then Return
            m_VendorMandatoryTrainingDueDays = value
            SetPageDirty(True)


            RaisePropertyChanged("VendorMandatoryTrainingDueDays")
        End Set
    End Property
    ''' <summary>
    ''' Turning this off also turns off AllowAdditionalFormula. Turning it on leaves
    ''' AllowAdditionalFormula as it was, so the user must switch that one on separately.
    ''' </summary>
    Public Property AllowAlternateFunding As Boolean
        Get
            Return m_AllowAlternateFunding
        End Get
        Set(value As Boolean)
            If Object.Equals(m_AllowAlternateFunding, value) Then Return
            m_AllowAlternateFunding = value

            If value = False Then
                ' The assignment goes through the property, not the field. The formula flag's own
                ' setter therefore marks the page dirty and raises its notification before this
                ' setter raises AllowAlternateFunding's.
                If AllowAdditionalFormula = True Then
                    AllowAdditionalFormula = False
                End If
            End If

            SetPageDirty(True)
            RaisePropertyChanged("AllowAlternateFunding")
        End Set
    End Property

    ''' <summary>
    ''' Compares with = rather than Object.Equals, which gives the same result for Boolean.
    ''' AllowAlternateFunding's setter can also reach this setter, not only the view.
    ''' </summary>
    Public Property AllowAdditionalFormula As Boolean
        Get
            Return m_AllowAdditionalFormula
        End Get
        Set(value As Boolean)
            If m_AllowAdditionalFormula = value Then Return
            m_AllowAdditionalFormula = value
            SetPageDirty(True)


            RaisePropertyChanged("AllowAdditionalFormula")
        End Set
    End Property
    ''' <summary>
    ''' The value is stored only when it differs, but the page is not marked dirty and no
    ''' notification is raised. A bound view is not told when code changes it, and editing it does
    ''' not count as an unsaved change.
    ''' </summary>
    Public Property ProgramCharacteristicsStatus As String
        Get
            Return m_ProgramCharacteristicsStatus
        End Get
        Set(value As String)
            If Object.Equals(m_ProgramCharacteristicsStatus, value) Then Return
            m_ProgramCharacteristicsStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Follows the same store-only rule as ProgramCharacteristicsStatus: no dirty flag and no
    ''' change notification.
    ''' </summary>
    Public Property ProgramCharacteristicsYear As String
        Get
            Return m_ProgramCharacteristicsYear
        End Get
        Set(value As String)
            If Object.Equals(m_ProgramCharacteristicsYear, value) Then Return
            m_ProgramCharacteristicsYear = value
        End Set
    End Property
    ''' <summary>
    ''' Integer compare by value; the setter accepts any Integer, including 0 and negative numbers.
    ''' </summary>
    Public Property EBTStateFIPSCode As Integer
        Get
            Return m_EBTStateFIPSCode
        End Get
        Set(value As Integer)
            If (Object.Equals(m_EBTStateFIPSCode, value)) Then
                Return
            End If

            m_EBTStateFIPSCode = value
            SetPageDirty(True)
            RaisePropertyChanged("EBTStateFIPSCode")
        End Set
    End Property

    ''' <summary>
    ''' An empty Short? boxes to Nothing, and Object.Equals(Nothing, Nothing) is True, so clearing
    ''' an ID that is already empty returns early. Going from empty to 0 or back counts as a change.
    ''' </summary>
    Public Property WICEBTSystemID As Short?
        Get
            Return m_WICEBTSystemID
        End Get
        Set
            If Object.Equals(m_WICEBTSystemID, Value) Then Return
            m_WICEBTSystemID = Value
            SetPageDirty(True)

            RaisePropertyChanged("WICEBTSystemID")
        End Set
    End Property
    ''' <summary>
    ''' Every assignment overwrites the field silently, even with the same value. Nothing marks the
    ''' page dirty and nothing notifies the view.
    ''' </summary>
    Public Property WICHealthGUID As String
        Get
            Return m_WICHealthGUID
        End Get
        Set(value As String)
            m_WICHealthGUID = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same nullable comparison as WICEBTSystemID: two empty values are equal, while empty
    ''' and 0 differ.
    ''' </summary>
    Public Property WICMISSystemID As Short?
        Get
            Return m_WICMISSystemID
        End Get
        Set
            If Object.Equals(m_WICMISSystemID, Value) Then Return
            m_WICMISSystemID = Value
            SetPageDirty(True)

            RaisePropertyChanged("WICMISSystemID")
        End Set
    End Property

    ''' <summary>
    ''' Text compare by content: Nothing and "" count as different, so either one replacing the
    ''' other marks the page dirty.
    ''' </summary>
    Public Property MessageVersion As String
        Get
            Return m_MessageVersion
        End Get
        Set
            If Object.Equals(m_MessageVersion, Value) Then Return
            m_MessageVersion = Value
            SetPageDirty(True)

            RaisePropertyChanged("MessageVersion")
        End Set
    End Property

    ''' <summary>
    ''' The setter does no bounds check, so 0 or a negative timeout is stored as given.
    ''' </summary>
    Public Property EbtAuthenticationTimeout As Integer
        Get
            Return m_EbtAuthenticationTimeout
        End Get
        Set
            If Object.Equals(m_EbtAuthenticationTimeout, Value) Then Return
            m_EbtAuthenticationTimeout = Value
            SetPageDirty(True)

            RaisePropertyChanged("EbtAuthenticationTimeout")
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; the setter does not check it against EbtCardIssuerIdentificationNumbers or
    ''' any other card setting.
    ''' </summary>
    Public Property EbtCardNumberLength As Integer
        Get
            Return m_EbtCardNumberLength
        End Get
        Set
            If Object.Equals(m_EbtCardNumberLength, Value) Then Return
            m_EbtCardNumberLength = Value
            SetPageDirty(True)

            RaisePropertyChanged("EbtCardNumberLength")
        End Set
    End Property

    ''' <summary>
    ''' The explicit = True does not change the test; the value is compared and stored as one whole
    ''' string, with no splitting or trimming.
    ''' </summary>
    Public Property EbtCardIssuerIdentificationNumbers As String
        Get
            Return m_EbtCardIssuerIdentificationNumbers
        End Get
        Set
            If Object.Equals(m_EbtCardIssuerIdentificationNumbers, Value) = True Then Return
            m_EbtCardIssuerIdentificationNumbers = Value
            SetPageDirty(True)

            RaisePropertyChanged("EbtCardIssuerIdentificationNumbers")
        End Set
    End Property

    ''' <summary>
    ''' The address is stored exactly as typed; the setter does no format check and does not trim
    ''' spaces.
    ''' </summary>
    Public Property StateAccountingFinanceFromEmailAddress As String
        Get
            Return m_StateAccountingFinanceFromEmailAddress
        End Get
        Set
            If Object.Equals(m_StateAccountingFinanceFromEmailAddress, Value) = True Then Return
            m_StateAccountingFinanceFromEmailAddress = Value
            SetPageDirty(True)

            RaisePropertyChanged("StateAccountingFinanceFromEmailAddress")
        End Set
    End Property

    ''' <summary>
    ''' Same handling as the From address: the text is stored as entered once it differs from the
    ''' current value.
    ''' </summary>
    Public Property StateAccountingFinanceToEmailAddress As String
        Get
            Return m_StateAccountingFinanceToEmailAddress
        End Get
        Set
            If Object.Equals(m_StateAccountingFinanceToEmailAddress, Value) = True Then Return
            m_StateAccountingFinanceToEmailAddress = Value
            SetPageDirty(True)

            RaisePropertyChanged("StateAccountingFinanceToEmailAddress")
        End Set
    End Property

    ''' <summary>
    ''' Same handling as the accounting addresses. The from and to values are independent and never
    ''' compared with each other.
    ''' </summary>
    Public Property AidtoCountiesSupportFromEmailAddress As String
        Get
            Return m_AidtoCountiesSupportFromEmailAddress
        End Get
        Set
            If Object.Equals(m_AidtoCountiesSupportFromEmailAddress, Value) = True Then Return
            m_AidtoCountiesSupportFromEmailAddress = Value
            SetPageDirty(True)

            RaisePropertyChanged("AidtoCountiesSupportFromEmailAddress")
        End Set
    End Property

    ''' <summary>
    ''' The last of the four address settings, with the same store, dirty and notify sequence.
    ''' </summary>
    Public Property AidtoCountiesSupportToEmailAddress As String
        Get
            Return m_AidtoCountiesSupportToEmailAddress
        End Get
        Set
            If Object.Equals(m_AidtoCountiesSupportToEmailAddress, Value) = True Then Return
            m_AidtoCountiesSupportToEmailAddress = Value
            SetPageDirty(True)
            RaisePropertyChanged("AidtoCountiesSupportToEmailAddress")
        End Set
    End Property

    ''' <summary>
    ''' Has no equality check and never marks the page dirty. The notification fires on every
    ''' assignment, even when the same list instance is set again.
    ''' </summary>
    Public Property CalendarMonths As List(Of String)
        Get
            Return m_CalendarMonths
        End Get
        Set(value As List(Of String))
            m_CalendarMonths = value
            RaisePropertyChanged("CalendarMonths")
        End Set
    End Property

    ''' <summary>
    ''' SelectedMonth rebuilds the backing field directly instead of calling this setter, then
    ''' raises the same CalendarDays notification itself.
    ''' </summary>
    Public Property CalendarDays As List(Of Integer)
        Get
            Return m_CalendarDays
        End Get
        Set(value As List(Of Integer))
            m_CalendarDays = value
            RaisePropertyChanged("CalendarDays")
        End Set
    End Property

    ''' <summary>
    ''' Any change of month resets the day and rebuilds the day list before the month itself is
    ''' stored, so the day list always belongs to the month that is about to be announced.
    ''' </summary>
    Public Property SelectedMonth As String
        Get
            Return m_SelectedMonth
        End Get
        Set(value As String)

            If Object.Equals(m_SelectedMonth, value) Then Return
            ' Stays 0 for a name that matches none of the twelve cases, which leaves the day list
            ' empty.
            Dim DaysInMonth = 0
            ' This writes the field directly, so SelectedDay's own equality check and dirty
            ' flag do not run. The screen is told here that the day became 0. The value 0 is
            ' never in CalendarDays, because that list starts at 1.
            m_SelectedDay = 0
            RaisePropertyChanged("SelectedDay")
            ' When the month is cleared to Nothing, the day is still reset, but the day list keeps
            ' its previous contents and no CalendarDays notification is raised.
            If value IsNot Nothing Then
                ' February always gets 28 days. No year is consulted here, so 29 is never offered.
                Select Case value
                    Case "January"
                        DaysInMonth = 31
                    Case "February"
                        DaysInMonth = 28
                    Case "March"
                        DaysInMonth = 31
                    Case "April"
                        DaysInMonth = 30
                    Case "May"
                        DaysInMonth = 31
                    Case "June"
                        DaysInMonth = 30
                    Case "July"
                        DaysInMonth = 31
                    Case "August"
                        DaysInMonth = 31
                    Case "September"
                        DaysInMonth = 30
                    Case "October"
                        DaysInMonth = 31
                    Case "November"
                        DaysInMonth = 30
                    Case "December"
                        DaysInMonth = 31
                End Select

                ' A new list replaces the old one instead of the old one being cleared. A List(Of
                ' Integer) raises no change events of its own, so the CalendarDays notification
                ' after the loop is what makes a bound view show the new days.
                Me.m_CalendarDays = New List(Of Integer)

                ' Worked example: "April" sets DaysInMonth to 30 and fills the list with 1 through
                ' 30. An unmatched name leaves DaysInMonth at 0, so the loop body never runs.
                For x = 1 To DaysInMonth
                    m_CalendarDays.Add(x)
                Next
                RaisePropertyChanged("CalendarDays")
            End If


            ' The month is stored only after the day list is rebuilt, so when the SelectedMonth
            ' notification fires, CalendarDays already matches the new month.
            m_SelectedMonth = value
            SetPageDirty(True)

            RaisePropertyChanged("SelectedMonth")
        End Set
    End Property

    ''' <summary>
    ''' Days chosen in the view come from CalendarDays, normally 1 up to the month's length. The
    ''' setter itself accepts any Integer and does not check it against the list.
    ''' </summary>
    Public Property SelectedDay As Integer
        Get
            Return m_SelectedDay
        End Get
        Set(value As Integer)
            ' Choosing the same day again returns early and does not mark the page dirty.
            If Object.Equals(m_SelectedDay, value) Then Return
            m_SelectedDay = value
            SetPageDirty(True)

            RaisePropertyChanged("SelectedDay")
        End Set
    End Property


End Class
