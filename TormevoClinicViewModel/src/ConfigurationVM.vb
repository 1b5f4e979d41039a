' Exposes shared lookup lists for the clinic user interface, each built from a matching collection
' on the shared m_Configuration object. Each property projects every configuration item into a
' Lookup wrapper object with a LINQ query and stores the result in a Shared backing field before
' returning it. The query runs again on every read, so the field holds whatever the most recent
' read produced, and callers get a fresh list each time rather than a cached one. m_Configuration
' and the collection being read must be set before any of these properties is read.
Imports Tormevo.Clinic.Persistence.DAO
Imports Tormevo.Core.Logging
Imports Tormevo.ProxyService
Imports System.ServiceModel
Imports Tormevo.Common.Messaging
Imports Tormevo.Model.ErrorHandling
Imports Tormevo.Clinic.Utilities.Framework
Imports Tormevo.Model.RequestResponse

Partial Public Class ConfigurationVM
    Inherits ViewModelBase

#Region "Member Variables"

    'Collections used throughout the application and backed by configuration but are not in the configuration object. Lookups 
    'that are simple (like states, ethnicities, etc) goes directly into view model objects.
    Private Shared m_AddressStates As IList(Of Lookup.State)
    ''' <summary>
    ''' These fields are declared Shared, so one list per lookup exists for the whole process and
    ''' every ConfigurationVM instance reads and overwrites the same reference. None has an
    ''' initializer, so each stays Nothing until its property, if any, assigns it.
    ''' </summary>
    Private Shared m_LanguagesRead As IList(Of Clinic.ViewModel.Lookup.LanguageRead)
    Private Shared m_LanguagesSpoken As IList(Of Clinic.ViewModel.Lookup.LanguageSpoken)
    Private Shared m_PhysicalPresenceExceptions As IList(Of Clinic.ViewModel.Lookup.ExceptionReasons)
    Private Shared m_SpecialNeeds As IList(Of Clinic.ViewModel.Lookup.SpecialNeed)
    ''' <summary>
    ''' This field and the next three all hold Lookup.IdentityDocument, so one wrapper type serves
    ''' the general list and the adult, child and infant lists alike.
    ''' </summary>
    Private Shared m_IdentityDocuments As IList(Of Lookup.IdentityDocument)
    Private Shared m_AdultIdentityDocuments As IList(Of Lookup.IdentityDocument)
    Private Shared m_ChildIdentityDocuments As IList(Of Lookup.IdentityDocument)
    Private Shared m_InfantIdentityDocuments As IList(Of Lookup.IdentityDocument)
    Private Shared m_Races As IList(Of Lookup.Race)
    Private Shared m_Ethnicities As IList(Of Lookup.Ethnicity)
    Private Shared m_EducationLevels As IList(Of Lookup.EducationLevel)
    Private Shared m_EmploymentStatuses As IList(Of Lookup.EmploymentStatus)
    Private Shared m_HomelessStatuses As IList(Of Lookup.HomelessStatus)
    Private Shared m_MilitaryStatuses As IList(Of Lookup.MilitaryStatus)
    Private Shared m_MaritalStatuses As IList(Of Lookup.MaritalStatus)
    Private Shared m_ProxyReasonsInactivated As IList(Of Lookup.ReasonInactivated)
    Private Shared m_MigrantStatuses As IList(Of Lookup.MigrantStatus)
    Private Shared m_VoterRegistrations As IList(Of Lookup.VoterRegistration)
    Private Shared m_ProofsOfFosterCare As IList(Of Lookup.ProofOfFosterCare)
    ''' <summary>
    ''' The element types here and for the income frequency lists carry a VM suffix, unlike most
    ''' neighbours, so code that switches between them must use these exact type names.
    ''' </summary>
    Private Shared m_ZeroIncomeReasons As IList(Of Lookup.ZeroIncomeReasonVM)
    Private Shared m_IncomeSources As IList(Of Lookup.IncomeSource)
    Private Shared m_IncomeProofs As IList(Of Lookup.IncomeProof)
    Private Shared m_AdjunctProofs As IList(Of Lookup.AdjunctProof)
    Private Shared m_BloodworkReferralSources As IList(Of Lookup.BioChemicalReferralSource)
    Private Shared m_BloodworkExemptReasons As IList(Of Lookup.BloodworkExemptReason)
    Private Shared m_BloodworkDeferredReasons As IList(Of Lookup.BloodworkDeferredReason)
    Private Shared m_DeliveryTypes As IList(Of Lookup.DeliveryType)
    Private Shared m_CellPhoneCarriers As IList(Of Lookup.CellPhoneCarrier)
    Private Shared m_ImmunizationStatuses As IList(Of Lookup.ImmunizationStatus)
    Private Shared m_ResidenceProofs As IList(Of Lookup.ResidenceProof)
    Private Shared m_ProofOfPregnancies As IList(Of Lookup.ProofOfPregnancy)
    Private Shared m_BreastFeedingComplications As IList(Of Lookup.BreastFeedingComplication)
    Private Shared m_BreastFeedingFrequencies As IList(Of Lookup.BreastFeedingFrequency)
    Private Shared m_BreastFeedingStoppedReasons As IList(Of Lookup.BreastFeedingStoppedReason)
    Private Shared m_WicCategories As IList(Of Lookup.WicCategory)
    Private Shared m_NutritionalEducationRefusedReasons As IList(Of Lookup.NutritionalEducationRefusedReason)
    Private Shared m_NutritionEducationStatuses As IList(Of Lookup.NutritionEducationStatus)
    Private Shared m_PhysicalActivity As IList(Of Lookup.PhysicalActivity)
    Private Shared m_TVVideoViewing As IList(Of Lookup.TVVideoViewing)
    Private Shared m_BreastPumpIssuanceReasons As IList(Of Lookup.BreastPumpIssuanceReason)
    Private Shared m_TransactionTypes As IList(Of Lookup.TransactionType)
    Private Shared m_GrowthChartTypes As IList(Of Lookup.GrowthChartType)
    Private Shared m_UnitOfMeasure As IList(Of Lookup.UnitOfMeasure)
    Private Shared m_ManufacturerTypes As IList(Of Lookup.ManufacturerType)
    Private Shared m_UnitOfMeasures As IList(Of Lookup.UnitOfMeasure)
    Private Shared m_PhoneTypes As IList(Of Lookup.PhoneType)
    Private Shared m_FICreationStatuses As IList(Of Lookup.FICreationStatus)
    Private Shared m_ReferralType As IList(Of Lookup.ReferralType)
    Private Shared m_ReferralResult As IList(Of Lookup.ReferralResult)
    Private Shared m_ReferralRefused As IList(Of Lookup.ReferralRefusedReason)
    Private Shared m_IssuanceFrequency As IList(Of Lookup.IssuanceFrequency)
    Private Shared m_DeactivateReason As IList(Of Lookup.DeactivateReason)
    Private Shared m_CertificationTerminationReasons As IList(Of Lookup.CertificationTerminationReason)
    Private Shared m_CertificationReinstatementReasons As IList(Of Lookup.CertificationReinstatementReason)
    Private Shared m_JournalActivity As IList(Of Lookup.JournalActivity)
    Private Shared m_PeerCounselingContactTypes As IList(Of Lookup.BreastFeedingPeerCounselingContactType)
    Private Shared m_PeerCounselingContactLocations As IList(Of Lookup.BreastFeedingPeerCounselingContactLocation)
    Private Shared m_MaterialGivens As IList(Of Lookup.MaterialGiven)
    Private Shared m_FormulaGivenAmounts As IList(Of Lookup.FormulaGivenAmount)
    Private Shared m_BreastfeedingTopics As IList(Of Lookup.BreastfeedingTopic)
    Private Shared m_CarePlanGoalOutcomes As IList(Of Lookup.CarePlanGoalOutcome)
    ''' <summary>
    ''' Unlike every other field in this region, this one is not Shared, so each ConfigurationVM
    ''' instance keeps its own care plan goal list. It is also typed on Model.CarePlanGoal instead
    ''' of a Lookup type.
    ''' </summary>
    Private m_CarePlanGoals As IList(Of Model.CarePlanGoal)
    Private Shared m_LengthWeightReferralSources As IList(Of Lookup.LengthWeightReferralSource)

    Private Shared m_BreastFeedingStoppedAges As IList(Of Lookup.BreastFeedingStoppedAge)
    Private Shared m_SupplementGivenAges As IList(Of Lookup.SupplementGivenAge)
    Private Shared m_ApplicationInEligibilityReasons As IList(Of Lookup.ApplicationInEligibilityReason)
    Private Shared m_ApplicationStatuses As IList(Of Lookup.ApplicationStatus)
    Private Shared m_IncomeFrequencies As IList(Of Lookup.IncomeFrequencyVM)
    Private Shared m_TotalIncomeFrequencies As IList(Of Lookup.TotalIncomeFrequencyVM)
    Private Shared m_VendorOwnershipTypes As IList(Of Lookup.VendorOwnershipType)
    Private Shared m_VendorStoreTypes As IList(Of Lookup.VendorStoreType)
    Private Shared m_CustomerServiceIssueTypes As IList(Of Lookup.CustomerServiceIssueType)
    Private Shared m_CustomerServiceIssueResolutionTypes As IList(Of Lookup.CustomerServiceIssueResolutionType)
    Private Shared m_CustomerServiceIssueStatuses As IList(Of Lookup.CustomerServiceIssueStatus)
    Private Shared m_PriceSurveyStatuses As IList(Of Lookup.PriceSurveyStatus)
    Private Shared m_InventoryTransferRequestStatuses As IList(Of Lookup.InventoryTransferRequestStatus)
    Private Shared m_InventoryTransferRequestSubmitToTypes As IList(Of Lookup.InventoryTransferRequestSubmitToType)
    Private Shared m_ReportStatuses As IList(Of Lookup.ReportStatus)
    Private Shared m_BatchProcesses As IList(Of Lookup.BatchProcess)
    Private Shared m_SystemProcesses As IList(Of Lookup.SystemProcess)
    Private Shared m_OverrideReasons As IList(Of Lookup.PeerGroupAssignmentManualOverrideReason)
    Private Shared m_WICTaskPriorityLevels As IList(Of Lookup.WicTaskPriorityLevel)
    Private Shared m_NutritionEducationClassModes As IList(Of Lookup.NutritionEducationClassMode)
    Private Shared m_OnlineApplicantStatus As IList(Of Lookup.OnlineApplicantStatus)
    Private Shared m_NutritionEducationMethod As IList(Of Lookup.Method)
    Private Shared m_NutritionEducationType As IList(Of Lookup.NutritionEducationType)
    Private Shared m_WicTaskStatuses As IList(Of Lookup.WicTaskStatus)
    Private Shared m_InventorySurveyAssessments As IList(Of Lookup.InventorySurveyAssessment)
    Private Shared m_InventorySurveyStatuses As IList(Of Lookup.InventorySurveyStatus)
    Private Shared m_MonitoringVisitAssessments As IList(Of Lookup.MonitoringVisitAssessment)
    Private Shared m_MonitoringVisitStatuses As IList(Of Lookup.MonitoringVisitStatus)
    Private Shared m_MonitoringVisitTypes As IList(Of Lookup.MonitoringVisitType)
    Private Shared m_MonitoringVisitObservations As IList(Of Lookup.MonitoringVisitObservation)
    Private Shared m_SourcesOfDrinkingWater As IList(Of Lookup.SourceOfDrinkingWater)
    Private Shared m_InvestigationStatuses As IList(Of Lookup.InvestigationStatus)
    Private Shared m_InvestigationAssessments As IList(Of Lookup.InvestigationAssessment)
    Private Shared m_NavModules As IList(Of Lookup.NavModule)
    ''' <summary>
    ''' These two fields hold Model types rather than Lookup wrappers, so items placed in them are
    ''' model objects and not the wrapper type used by most other lookups.
    ''' </summary>
    Private Shared m_FoodSubcategory As IList(Of Model.FoodSubcategory)
    Private Shared m_Foods As IList(Of Model.Food)
    Private Shared m_ViolationTypes As IList(Of Lookup.ViolationType)
    Private Shared m_NewApplicantPriceAcceptanceMethods As IList(Of Lookup.NewApplicantPriceAcceptanceMethod)
    Private Shared m_ViolationReviewPeriodDefinitions As IList(Of Lookup.ViolationReviewPeriodDefinition)
    Private Shared m_MultipleDisqualificationsImplementations As IList(Of Lookup.MultipleDisqualificationsImplementation)
    ''' <summary>
    ''' The element type is reached through Model.Lookup here, not through the bare Lookup prefix
    ''' used by most other fields.
    ''' </summary>
    Private Shared m_ForcePayVoidReasons As IList(Of Model.Lookup.FIVoidReason)
    Private Shared m_ExpenseRevenueCategories As IList(Of Lookup.ExpenseRevenueCategory)
    Private Shared m_ComplianceBuyAssessments As IList(Of Lookup.ComplianceBuyAssessment)
    Private Shared m_ComplianceBuyStatuses As IList(Of Lookup.ComplianceBuyStatus)
    Private Shared m_InventoryAuditAssessments As IList(Of Lookup.InventoryAuditAssessment)
    Private Shared m_InventoryAuditStatuses As IList(Of Lookup.InventoryAuditStatus)
    Private Shared m_AlgorithmFunctions As IList(Of Lookup.AlgorithmFunction)
    Private Shared m_AlgorithmDomains As IList(Of Lookup.AlgorithmDomain)
    Private Shared m_AlgorithmOperators As IList(Of Lookup.AlgorithmOperator)
    Private Shared m_AlgorithmPlaceholders As IList(Of Lookup.AlgorithmPlaceholder)
    Private Shared m_HighRiskReasons As IList(Of Lookup.VendorHighRiskReason)
    Private Shared m_CommunicationTemplateTypes As IList(Of Lookup.CommunicationTemplateType)
    Private Shared m_PreferredMethodsOfContact As IList(Of Lookup.PreferredMethodOfContact)
    Private Shared m_ExternalFactorComparisonMetrics As IList(Of Lookup.ExternalFactorComparisonMetric)
    Private Shared m_ForecastComponentTypes As IList(Of Lookup.ForecastComponentType)
    Private Shared m_HearingTypes As IList(Of Lookup.HearingType)
    Private Shared m_HearingReasons As IList(Of Lookup.HearingReason)
    Private Shared m_HearingOutcomes As IList(Of Lookup.HearingOutcome)
    Private Shared m_VendorAppealStatuses As IList(Of Lookup.VendorAppealStatus)
    Private Shared m_VendorAppealOutcomes As IList(Of Lookup.VendorAppealOutcome)
    ''' <summary>
    ''' AppointmentStatus and AppointmentMadeType carry no Lookup prefix, so they resolve through
    ''' the imported namespaces or the class's own namespace, not through Lookup.
    ''' </summary>
    Private Shared m_AppointmentStatuses As IList(Of AppointmentStatus)
    Private Shared m_AppointmentMadeTypes As IList(Of AppointmentMadeType)
    Private Shared m_AlternateFundingSources As IList(Of Lookup.AlternateFundingSource)
    Private Shared m_PendingListOverrideReasons As IList(Of Lookup.PendingListOverrideReason)
    Private Shared m_PendingListRemovedReasons As IList(Of Lookup.PendingListRemovedReason)
    Private Shared m_PendingListClearReasons As IList(Of Lookup.PendingListClearReason)
    Private Shared m_PendingListAddedReasons As IList(Of Lookup.PendingListAddedReason)
    ''' <summary>
    ''' PendingListStatus is likewise written without a Lookup prefix, even though the other pending
    ''' list fields around it use Lookup types.
    ''' </summary>
    Private Shared m_PendingListStatuses As IList(Of PendingListStatus)
    Private Shared m_AppointmentCancelReasons As IList(Of Lookup.AppointmentCancelReason)
    Private Shared m_AppointmentRescheduleReasons As IList(Of Lookup.AppointmentRescheduleReason)
    Private Shared m_EventTypes As IList(Of Lookup.EventType)
    Private Shared m_TrainingEventTypes As IList(Of Lookup.TrainingEventType)
    Private Shared m_StaffRoleCodes As IList(Of Lookup.StaffRoleCode)
    Private Shared m_VendorRepresentativeTypes As IList(Of Lookup.VendorRepresentativeType)
    Private Shared m_NonAnalysisOpenInvestigationReasons As IList(Of Lookup.NonAnalysisOpenInvestigationReason)
    Private Shared m_ExpenseReportStatuses As IList(Of Lookup.ExpenseReportStatus)
    Private Shared m_DashboardTypes As IList(Of Lookup.DashboardType)
    Private Shared m_CaseFileFinalAssessments As IList(Of Lookup.CaseFileFinalAssessment)
    Private Shared m_CaseInvestigationReasons As IList(Of Lookup.CaseInvestigationReason)
    Private Shared m_SanctionStatuses As IList(Of Lookup.SanctionStatus)
    Private Shared m_SanctionTypes As IList(Of Lookup.SanctionType)
    Private Shared m_SanctionTerms As IList(Of Lookup.SanctionTerm)
    Private Shared m_CaseAppealReasons As IList(Of Lookup.CaseAppealReason)
    Private Shared m_CaseAppealStatuses As IList(Of Lookup.CaseAppealStatus)
    Private Shared m_Regions As IList(Of Lookup.Region)
    Private Shared m_OrganizationTypes As IList(Of Lookup.OrganizationType)
    Private Shared m_StaffEventStatuses As IList(Of Lookup.StaffEventStatus)
    Private Shared m_StaffTrainingStatuses As IList(Of Lookup.StaffTrainingStatus)
    Private Shared m_EBTErrorCodes As IList(Of Lookup.EBTErrorCode)
    Private Shared m_AltitudeBloodWorkAdjustments As IList(Of Lookup.AltitudeBloodWorkAdjustment)
    Private Shared m_AppUserTypes As IList(Of Lookup.AppUserType)
    Private Shared m_PackageTypes As IList(Of Lookup.PackageType)
    Private Shared m_MinimumInventoryDefinitionTypes As IList(Of Lookup.MinimumInventoryDefinitionType)
    Private Shared m_OutreachOrganizationTypes As IList(Of Lookup.OutreachOrganizationType)
    Private Shared m_OutreachOrganizationSiteTypes As IList(Of Lookup.OutreachOrganizationSiteType)
    Private Shared m_OutreachIndividualCommunicationPreferences As IList(Of Lookup.OutreachIndividualCommunicationPreference)
    Private Shared m_LocalAgencyAndClinicAnalysisReportTypes As IList(Of Lookup.LocalAgencyAndClinicAnalysisReportType)
    Private Shared m_EBTBenefitReconciliationExceptionOutcomes As IList(Of Lookup.EBTBenefitReconciliationExceptionOutcome)
    Private Shared m_EBTBenefitReconciliationExceptions As IList(Of Lookup.EBTBenefitReconciliationException)
    Private Shared m_VendorTerminationReasons As IList(Of Lookup.VendorTerminationReason)
    Private Shared m_QuestionTypes As IList(Of Lookup.QuestionType)
    Private Shared m_VendorTrainingLocations As IList(Of Lookup.VendorTrainingLocation)
    Private Shared m_RiskFactorAssignmentTypes As IList(Of Lookup.RiskFactorAssignmentType)
    Private Shared m_InventoryAuditDataSources As IList(Of Lookup.InventoryAuditDataSources)
    Private Shared m_InventoryAuditPriceFactorLevels As IList(Of Lookup.InventoryAuditPriceFactorLevels)
    ''' <summary>
    ''' This is the last backing field. Many fields in this region have no matching property among
    ''' the four below, so reading them returns Nothing until something else assigns them.
    ''' </summary>
    Private Shared m_HeightWeightDeferredReasons As IList(Of Lookup.HeightWeightDeferredReason)

#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns a newly built list of inventory audit data source wrappers. The list is rebuilt on
    ''' every read, so two reads give two different list instances whose items are distinct wrapper
    ''' objects, even when the configuration has not changed.
    ''' </summary>
    Public Shared ReadOnly Property InventoryAuditDataSources As IList(Of Lookup.InventoryAuditDataSources)
        Get
            ' Wraps each configuration item in a new Lookup.InventoryAuditDataSources and
            ' materializes the sequence with ToList, which keeps the configuration order. For
            ' example, three configured sources give a three-item list in the same order, and an
            ' empty collection gives an empty list. If m_Configuration or its collection is
            ' Nothing, the query throws before the field is reassigned.
            m_InventoryAuditDataSources = (From _WCM In m_Configuration.InventoryAuditDataSources Select New Lookup.InventoryAuditDataSources(_WCM)).ToList()
            Return m_InventoryAuditDataSources
        End Get
    End Property

    ''' <summary>
    ''' Returns the inventory audit price factor levels as wrapper objects, rebuilt from
    ''' configuration on each read in the same way as the data sources above.
    ''' </summary>
    Public Shared ReadOnly Property InventoryAuditPriceFactorLevels As IList(Of Lookup.InventoryAuditPriceFactorLevels)
        Get
            ' Each configured level becomes one Lookup.InventoryAuditPriceFactorLevels, so the
            ' returned count always equals the configured count. The shared field is overwritten
            ' with the new list, and any list reference taken by an earlier caller keeps its old
            ' contents.
            m_InventoryAuditPriceFactorLevels = (From _WCM In m_Configuration.InventoryAuditPriceFactorLevels Select New Lookup.InventoryAuditPriceFactorLevels(_WCM)).ToList()
            Return m_InventoryAuditPriceFactorLevels
        End Get
    End Property
    ''' <summary>
    ''' Returns the task status lookup list. The property name uses WIC while the field and element
    ''' type use Wic, so searches for either spelling find only part of the chain.
    ''' </summary>
    Public Shared ReadOnly Property WICTaskStatuses As IList(Of Lookup.WicTaskStatus)
        Get
            ' Builds one Lookup.WicTaskStatus per entry in the configuration's WICTaskStatuses
            ' collection. Because ToList runs immediately, a later change to that collection does
            ' not affect a list already returned. The change shows only on the next read of this
            ' property.
            m_WicTaskStatuses = (From _WCM In m_Configuration.WICTaskStatuses Select New Lookup.WicTaskStatus(_WCM)).ToList()
            Return m_WicTaskStatuses
        End Get
    End Property

    ''' <summary>
    ''' Returns the inventory survey statuses as wrapper objects. Like the other properties here, it
    ''' has no lock, so concurrent reads each build their own list and the shared field ends up
    ''' holding whichever list was assigned last.
    ''' </summary>
    Public Shared ReadOnly Property InventorySurveyStatuses As IList(Of Lookup.InventorySurveyStatus)
        Get
            ' Projects each configured inventory survey status into a new
            ' Lookup.InventorySurveyStatus. Two configured statuses yield a two-item list. The
            ' field is then set to that list and returned, so the value returned and the value
            ' stored are the same reference for this call.
            m_InventorySurveyStatuses = (From _WCM In m_Configuration.InventorySurveyStatuses Select New Lookup.InventorySurveyStatus(_WCM)).ToList()
            Return m_InventorySurveyStatuses
        End Get
    End Property

#End Region

#Region "Methods"


#End Region

End Class
