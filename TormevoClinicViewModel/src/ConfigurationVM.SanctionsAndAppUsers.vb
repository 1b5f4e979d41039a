Imports System.ComponentModel
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Helper
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework
Imports Tormevo.Framework.ViewModel
Imports DriverLicense = Tormevo.Clinic.ViewModel.Lookup.DriverLicense
Imports Language = Tormevo.Clinic.ViewModel.Lookup.Language
Imports HealthCondition = Tormevo.Clinic.ViewModel.Lookup.HealthCondition

Partial Public Class ConfigurationVM
    Inherits ViewModelBase

#Region "Member Variables"

#End Region

#Region "Lookup Collections (Getters Only)"

    ''' <summary>
    ''' Every lookup in this region uses the same pattern. The first read wraps each configuration
    ''' item in a view-model object and stores the list in a shared field, and every later read
    ''' returns that same list.
    ''' </summary>
    Public Shared ReadOnly Property NonAnalysisOpenInvestigationReasons() As IList(Of NonAnalysisOpenInvestigationReason)
        Get
            ' ToList builds the wrappers at once, in the configuration's order. The cache
            ' therefore does not follow later changes to this configuration list or a later
            ' reassignment of m_Configuration. An empty source gives an empty list, which is
            ' cached like any other and never rebuilt.
            If m_NonAnalysisOpenInvestigationReasons Is Nothing Then m_NonAnalysisOpenInvestigationReasons = (From _NonAnalysisOpenInvestigationReason In m_Configuration.NonAnalysisOpenInvestigationReasons Select New NonAnalysisOpenInvestigationReason(_NonAnalysisOpenInvestigationReason)).ToList
            ' Every caller receives this one list object, so anything added to or removed from it
            ' is seen by every later reader.
            Return m_NonAnalysisOpenInvestigationReasons
        End Get
    End Property

    ''' <summary>
    ''' Like every getter in this region, this one reads m_Configuration only on its first call, so
    ''' m_Configuration must already be assigned by then. If it is Nothing, evaluating the query
    ''' source throws a NullReferenceException before the assignment happens, so the cache field
    ''' stays Nothing and the next read tries again.
    ''' </summary>
    Public Shared ReadOnly Property ExpenseReportStatuses() As IList(Of ExpenseReportStatus)
        Get
            ' Each configuration item gets its own new ExpenseReportStatus wrapper, built in the
            ' configuration's order. No wrapper is shared between items or with any other lookup
            ' list.
            If m_ExpenseReportStatuses Is Nothing Then m_ExpenseReportStatuses = (From _ExpenseReportStatus In m_Configuration.ExpenseReportStatuses Select New ExpenseReportStatus(_ExpenseReportStatus)).ToList
            Return m_ExpenseReportStatuses
        End Get
    End Property

    ''' <summary>
    ''' Each lookup has its own cache field, so reading DashboardTypes builds only this list, and
    ''' the other lookups stay unbuilt until they are read. Lists first read at different times each
    ''' reflect whatever m_Configuration held at their own first read.
    ''' </summary>
    Public Shared ReadOnly Property DashboardTypes() As IList(Of DashboardType)
        Get
            If m_DashboardTypes Is Nothing Then m_DashboardTypes = (From _DashboardType In m_Configuration.DashboardTypes Select New DashboardType(_DashboardType)).ToList
            Return m_DashboardTypes
        End Get
    End Property

    ''' <summary>
    ''' Reading this property twice returns the same list object. The wrappers inside it are the
    ''' same instances too, so reference comparisons between items read at different times succeed.
    ''' </summary>
    Public Shared ReadOnly Property CaseInvestigationReasons() As IList(Of CaseInvestigationReason)
        Get
            If m_CaseInvestigationReasons Is Nothing Then m_CaseInvestigationReasons = (From _CaseInvestigationReason In m_Configuration.CaseInvestigationReasons Select New CaseInvestigationReason(_CaseInvestigationReason)).ToList
            Return m_CaseInvestigationReasons
        End Get
    End Property

    ''' <summary>
    ''' SanctionTypes and SanctionTerms are built from separate configuration lists into separate
    ''' caches. Nothing in these getters links a term to a type, so any pairing between them is made
    ''' by the code that reads both.
    ''' </summary>
    Public Shared ReadOnly Property SanctionTypes() As IList(Of SanctionType)
        Get
            If m_SanctionTypes Is Nothing Then m_SanctionTypes = (From _SanctionType In m_Configuration.SanctionTypes Select New SanctionType(_SanctionType)).ToList
            Return m_SanctionTypes
        End Get
    End Property

    Public Shared ReadOnly Property SanctionTerms() As IList(Of SanctionTerm)
        Get
            If m_SanctionTerms Is Nothing Then m_SanctionTerms = (From _SanctionTerm In m_Configuration.SanctionTerms Select New SanctionTerm(_SanctionTerm)).ToList
            Return m_SanctionTerms
        End Get
    End Property

    Public Shared ReadOnly Property CaseAppealReasons() As IList(Of CaseAppealReason)
        Get
            If m_CaseAppealReasons Is Nothing Then m_CaseAppealReasons = (From _CaseAppealReason In m_Configuration.CaseAppealReasons Select New CaseAppealReason(_CaseAppealReason)).ToList
            Return m_CaseAppealReasons
        End Get
    End Property

    Public Shared ReadOnly Property StaffEventStatuses() As IList(Of StaffEventStatus)
        Get
            If m_StaffEventStatuses Is Nothing Then m_StaffEventStatuses = (From _StaffEventStatus In m_Configuration.StaffEventStatuses Select New StaffEventStatus(_StaffEventStatus)).ToList
            Return m_StaffEventStatuses
        End Get
    End Property

    Public Shared ReadOnly Property StaffTrainingStatuses() As IList(Of StaffTrainingStatus)
        Get
            If m_StaffTrainingStatuses Is Nothing Then m_StaffTrainingStatuses = (From _StaffTrainingStatus In m_Configuration.StaffTrainingStatuses Select New StaffTrainingStatus(_StaffTrainingStatus)).ToList
            Return m_StaffTrainingStatuses
        End Get
    End Property

    ''' <summary>
    ''' The property and its cache are Shared, so there is one list per application domain rather
    ''' than one per ConfigurationVM instance. Creating another ConfigurationVM does not rebuild the
    ''' list or pick up a different configuration for it.
    ''' </summary>
    Public Shared ReadOnly Property EBTErrorCodes() As IList(Of EBTErrorCode)
        Get
            If m_EBTErrorCodes Is Nothing Then m_EBTErrorCodes = (From _EBTErrorCode In m_Configuration.EBTErrorCodes Select New EBTErrorCode(_EBTErrorCode)).ToList
            Return m_EBTErrorCodes
        End Get
    End Property

    Public Shared ReadOnly Property AltitudeBloodWorkAdjustments() As IList(Of AltitudeBloodWorkAdjustment)
        Get
            If m_AltitudeBloodWorkAdjustments Is Nothing Then m_AltitudeBloodWorkAdjustments = (From _AltitudeBloodWorkAdjustment In m_Configuration.AltitudeBloodWorkAdjustments Select New AltitudeBloodWorkAdjustment(_AltitudeBloodWorkAdjustment)).ToList
            Return m_AltitudeBloodWorkAdjustments
        End Get
    End Property

    ''' <summary>
    ''' This is the full list, including any entry with ID 1. AppUserTypesNoSystemUser filters the
    ''' same configuration source, not this cached list, so building one neither builds nor depends
    ''' on the other.
    ''' </summary>
    Public Shared ReadOnly Property AppUserTypes() As IList(Of AppUserType)
        Get
            If m_AppUserTypes Is Nothing Then m_AppUserTypes = (From _AppUserType In m_Configuration.AppUserTypes Select New AppUserType(_AppUserType)).ToList
            Return m_AppUserTypes
        End Get

    End Property

    ''' <summary>
    ''' Holds the filtered user-type list. It stays Nothing until AppUserTypesNoSystemUser is first
    ''' read, and after that it is never rebuilt.
    ''' </summary>
    Private Shared m_AppUserTypesNoSystemUser As IList(Of AppUserType)
    ''' <summary>
    ''' Cached separately from AppUserTypes, so its items are different wrapper instances from those
    ''' in that list; an item selected from one list will not match the corresponding item in the
    ''' other by reference.
    ''' </summary>
    Public Shared ReadOnly Property AppUserTypesNoSystemUser() As IList(Of AppUserType)
        Get
            ' Only the entry whose ID is 1 is dropped; every other user type keeps its
            ' configuration order. If no entry has ID 1, the result holds the same types as
            ' AppUserTypes.
            If m_AppUserTypesNoSystemUser Is Nothing Then m_AppUserTypesNoSystemUser = (From _AppUserType In m_Configuration.AppUserTypes
                                                                Where Not _AppUserType.ID = 1
                                                                Select New AppUserType(_AppUserType)).ToList
            ' For example, if the configuration's user types have IDs 1, 2 and 3, AppUserTypes
            ' holds three wrappers and this list holds two, for IDs 2 and 3 in that order. In the
            ' Where clause, Not applies to the whole comparison, so only IDs equal to 1 are
            ' excluded, and every entry with that ID is dropped.
            Return m_AppUserTypesNoSystemUser
        End Get
    End Property

    Public Shared ReadOnly Property PackageTypes() As IList(Of PackageType)
        Get
            If m_PackageTypes Is Nothing Then m_PackageTypes = (From _PackageType In m_Configuration.PackageTypes Select New PackageType(_PackageType)).ToList
            Return m_PackageTypes
        End Get
    End Property

    ''' <summary>
    ''' Duplicate entries in the configuration are each wrapped separately and kept. No getter in
    ''' this region removes duplicates; the only filter is the ID check in AppUserTypesNoSystemUser.
    ''' </summary>
    Public Shared ReadOnly Property MinimumInventoryDefinitionTypes() As IList(Of MinimumInventoryDefinitionType)
        Get
            If m_MinimumInventoryDefinitionTypes Is Nothing Then m_MinimumInventoryDefinitionTypes = (From _MinimumInventoryDefinitionType In m_Configuration.MinimumInventoryDefinitionTypes Select New MinimumInventoryDefinitionType(_MinimumInventoryDefinitionType)).ToList
            Return m_MinimumInventoryDefinitionTypes
        End Get
    End Property

    Public Shared ReadOnly Property OutreachIndividualCommunicationPreferences() As IList(Of OutreachIndividualCommunicationPreference)
        Get
            If m_OutreachIndividualCommunicationPreferences Is Nothing Then m_OutreachIndividualCommunicationPreferences = (From _OutreachIndividualCommunicationPreference In m_Configuration.OutreachIndividualCommunicationPreferences Select New OutreachIndividualCommunicationPreference(_OutreachIndividualCommunicationPreference)).ToList
            Return m_OutreachIndividualCommunicationPreferences
        End Get
    End Property

    Public Shared ReadOnly Property LocalAgencyAndClinicAnalysisReportTypes() As IList(Of LocalAgencyAndClinicAnalysisReportType)
        Get
            If m_LocalAgencyAndClinicAnalysisReportTypes Is Nothing Then m_LocalAgencyAndClinicAnalysisReportTypes = (From _LocalAgencyAndClinicAnalysisReportType In m_Configuration.LocalAgencyAndClinicAnalysisReportTypes Select New LocalAgencyAndClinicAnalysisReportType(_LocalAgencyAndClinicAnalysisReportType)).ToList
            Return m_LocalAgencyAndClinicAnalysisReportTypes
        End Get
    End Property

    ''' <summary>
    ''' The range variable _EBTBEE is only a local name for each configuration entry inside the
    ''' query. Its name has no effect on the result, which is built and cached like the other
    ''' lookups.
    ''' </summary>
    Public Shared ReadOnly Property EBTBenefitReconciliationExceptions() As IList(Of EBTBenefitReconciliationException)
        Get
            If m_EBTBenefitReconciliationExceptions Is Nothing Then m_EBTBenefitReconciliationExceptions = (From _EBTBEE In m_Configuration.EBTBenefitReconciliationExceptions Select New EBTBenefitReconciliationException(_EBTBEE)).ToList
            Return m_EBTBenefitReconciliationExceptions
        End Get
    End Property

    Public Shared ReadOnly Property QuestionTypes() As IList(Of QuestionType)
        Get
            ' The range variable _WCM is likewise only a local name for each configuration
            ' question type. Each one is wrapped in a new QuestionType and cached on the first
            ' read, exactly as in the other getters.
            If m_QuestionTypes Is Nothing Then m_QuestionTypes = (From _WCM In m_Configuration.QuestionTypes Select New QuestionType(_WCM)).ToList
            Return m_QuestionTypes
        End Get
    End Property

#End Region

End Class
