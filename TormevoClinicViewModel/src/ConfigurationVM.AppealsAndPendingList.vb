' Exposes configuration lookup collections to the UI as lists of view-model wrapper objects. Each
' list is built by passing every entry of the matching m_Configuration collection to the wrapper's
' constructor. All the getters are shared, so they read the one class-wide m_Configuration and
' write class-wide backing fields. Most getters rebuild their list on every read, so callers see
' the configuration's current contents but get new objects each time. WicCategories and
' MaritalStatuses instead build their list once and reuse it. m_Configuration must be populated
' before any getter here runs, because each one enumerates it directly.
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.Logic
Imports Tormevo.Framework.Core
Imports Tormevo.Framework.ServiceProxies
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.Model.Metadata.Configuration
Imports Tormevo.Framework.ServiceProxies.Vendor

Partial Public Class ConfigurationVM
    Inherits ViewModelBase

#Region "Read only Lookup lists"

    ''' <summary>
    ''' Each read projects m_Configuration.HearingOutcomes anew. With three outcomes configured, two
    ''' successive reads return two separate three-element lists of distinct wrapper objects, and
    ''' m_HearingOutcomes keeps only the second. An item selected from an earlier list therefore
    ''' won't match the same outcome in a later list by reference.
    ''' </summary>
    Public Shared ReadOnly Property HearingOutcomes() As IList(Of ViewModel.Lookup.HearingOutcome)
        Get
            ' The field is written before returning, but the next read never checks it and simply
            ' overwrites it with a fresh projection.
            m_HearingOutcomes = (From _HearingOutcome In m_Configuration.HearingOutcomes Select New ViewModel.Lookup.HearingOutcome(_HearingOutcome)).ToList
            Return m_HearingOutcomes
        End Get
    End Property

    ''' <summary>
    ''' Any edit a caller makes to the returned list, such as adding or removing a status, is lost
    ''' on the next read, because the list is rebuilt from m_Configuration.VendorAppealStatuses.
    ''' </summary>
    Public Shared ReadOnly Property VendorAppealStatuses() As IList(Of ViewModel.Lookup.VendorAppealStatus)
        Get
            m_VendorAppealStatuses = (From _VendorAppealStatus In m_Configuration.VendorAppealStatuses Select New ViewModel.Lookup.VendorAppealStatus(_VendorAppealStatus)).ToList
            Return m_VendorAppealStatuses
        End Get
    End Property

    Public Shared ReadOnly Property VendorAppealOutcomes() As IList(Of ViewModel.Lookup.VendorAppealOutcome)
        Get
            m_VendorAppealOutcomes = (From _VendorAppealOutcome In m_Configuration.VendorAppealOutcomes Select New ViewModel.Lookup.VendorAppealOutcome(_VendorAppealOutcome)).ToList
            Return m_VendorAppealOutcomes
        End Get
    End Property

    ''' <summary>
    ''' The four pending-list reason getters (override, removed, clear, added) all rebuild on read,
    ''' so two separate reads return two independent list instances holding equal data.
    ''' </summary>
    Public Shared ReadOnly Property PendingListOverrideReasons() As IList(Of ViewModel.Lookup.PendingListOverrideReason)
        Get
            m_PendingListOverrideReasons = (From _PendingListOverrideReason In m_Configuration.PendingListOverrideReasons Select New ViewModel.Lookup.PendingListOverrideReason(_PendingListOverrideReason)).ToList
            Return m_PendingListOverrideReasons
        End Get
    End Property

    Public Shared ReadOnly Property PendingListRemovedReasons() As IList(Of ViewModel.Lookup.PendingListRemovedReason)
        Get
            m_PendingListRemovedReasons = (From _PendingListRemovedReason In m_Configuration.PendingListRemovedReasons Select New ViewModel.Lookup.PendingListRemovedReason(_PendingListRemovedReason)).ToList
            Return m_PendingListRemovedReasons
        End Get
    End Property

    Public Shared ReadOnly Property PendingListClearReasons() As IList(Of ViewModel.Lookup.PendingListClearReason)
        Get
            m_PendingListClearReasons = (From _PendingListClearReason In m_Configuration.PendingListClearReasons Select New ViewModel.Lookup.PendingListClearReason(_PendingListClearReason)).ToList
            Return m_PendingListClearReasons
        End Get
    End Property

    Public Shared ReadOnly Property PendingListAddedReasons() As IList(Of ViewModel.Lookup.PendingListAddedReason)
        Get
            m_PendingListAddedReasons = (From _PendingListAddedReason In m_Configuration.PendingListAddedReasons Select New ViewModel.Lookup.PendingListAddedReason(_PendingListAddedReason)).ToList
            Return m_PendingListAddedReasons
        End Get
    End Property

    ''' <summary>
    ''' Entries keep the order in which m_Configuration.AppointmentCancelReasons enumerates them,
    ''' because the query only selects and neither sorts nor filters.
    ''' </summary>
    Public Shared ReadOnly Property AppointmentCancelReasons() As IList(Of ViewModel.Lookup.AppointmentCancelReason)
        Get
            m_AppointmentCancelReasons = (From _AppointmentCancelReason In m_Configuration.AppointmentCancelReasons Select New ViewModel.Lookup.AppointmentCancelReason(_AppointmentCancelReason)).ToList
            Return m_AppointmentCancelReasons
        End Get
    End Property

    Public Shared ReadOnly Property AppointmentRescheduleReasons() As IList(Of ViewModel.Lookup.AppointmentRescheduleReason)
        Get
            m_AppointmentRescheduleReasons = (From _AppointmentRescheduleReason In m_Configuration.AppointmentRescheduleReasons Select New ViewModel.Lookup.AppointmentRescheduleReason(_AppointmentRescheduleReason)).ToList
            Return m_AppointmentRescheduleReasons
        End Get
    End Property

    ''' <summary>
    ''' An empty configuration collection gives an empty list rather than Nothing, since ToList
    ''' always produces a list.
    ''' </summary>
    Public Shared ReadOnly Property CaseFileFinalAssessments() As IList(Of ViewModel.Lookup.CaseFileFinalAssessment)
        Get
            m_CaseFileFinalAssessments = (From _CaseFileFinalAssessment In m_Configuration.CaseFileFinalAssessments Select New ViewModel.Lookup.CaseFileFinalAssessment(_CaseFileFinalAssessment)).ToList
            Return m_CaseFileFinalAssessments
        End Get
    End Property

    Public Shared ReadOnly Property SanctionStatuses() As IList(Of ViewModel.Lookup.SanctionStatus)
        Get
            m_SanctionStatuses = (From _SanctionStatus In m_Configuration.SanctionStatuses Select New ViewModel.Lookup.SanctionStatus(_SanctionStatus)).ToList
            Return m_SanctionStatuses
        End Get
    End Property

    Public Shared ReadOnly Property CaseAppealStatuses() As IList(Of ViewModel.Lookup.CaseAppealStatus)
        Get
            m_CaseAppealStatuses = (From _CaseAppealStatus In m_Configuration.CaseAppealStatuses Select New ViewModel.Lookup.CaseAppealStatus(_CaseAppealStatus)).ToList
            Return m_CaseAppealStatuses
        End Get
    End Property

    Public Shared ReadOnly Property Regions() As IList(Of ViewModel.Lookup.Region)
        Get
            ' A change to m_Configuration.Regions shows up on the next read of Regions with no
            ' reset needed, unlike the two cached getters at the end of this region.
            m_Regions = (From _Region In m_Configuration.Regions Select New ViewModel.Lookup.Region(_Region)).ToList
            Return m_Regions
        End Get
    End Property
    Public Shared ReadOnly Property OrganizationTypes() As IList(Of ViewModel.Lookup.OrganizationType)
        Get
            m_OrganizationTypes = (From _OrganizationType In m_Configuration.OrganizationTypes Select New ViewModel.Lookup.OrganizationType(_OrganizationType)).ToList
            Return m_OrganizationTypes
        End Get
    End Property

    Public Shared ReadOnly Property OutreachOrganizationTypes() As IList(Of ViewModel.Lookup.OutreachOrganizationType)
        Get
            m_OutreachOrganizationTypes = (From _OutreachOrganizationType In m_Configuration.OutreachOrganizationTypes Select New ViewModel.Lookup.OutreachOrganizationType(_OutreachOrganizationType)).ToList
            Return m_OutreachOrganizationTypes
        End Get
    End Property

    Public Shared ReadOnly Property OutreachOrganizationSiteTypes() As IList(Of ViewModel.Lookup.OutreachOrganizationSiteType)
        Get
            m_OutreachOrganizationSiteTypes = (From _OutreachOrganizationSiteType In m_Configuration.OutreachOrganizationSiteTypes Select New ViewModel.Lookup.OutreachOrganizationSiteType(_OutreachOrganizationSiteType)).ToList
            Return m_OutreachOrganizationSiteTypes
        End Get
    End Property

    Public Shared ReadOnly Property EBTBenefitReconciliationExceptionOutcomes() As IList(Of ViewModel.Lookup.EBTBenefitReconciliationExceptionOutcome)
        Get
            ' The query hands each raw configuration entry unchanged to the
            ' EBTBenefitReconciliationExceptionOutcome constructor and applies no filter of its
            ' own.
            m_EBTBenefitReconciliationExceptionOutcomes = (From _EBTBEO In m_Configuration.EBTBenefitReconciliationExceptionOutcomes Select New ViewModel.Lookup.EBTBenefitReconciliationExceptionOutcome(_EBTBEO)).ToList
            Return m_EBTBenefitReconciliationExceptionOutcomes
        End Get
    End Property

    Public Shared ReadOnly Property VendorTerminationReasons() As IList(Of ViewModel.Lookup.VendorTerminationReason)
        Get
            m_VendorTerminationReasons = (From _VendorTerminationReason In m_Configuration.VendorTerminationReasons Select New ViewModel.Lookup.VendorTerminationReason(_VendorTerminationReason)).ToList
            Return m_VendorTerminationReasons
        End Get
    End Property

    ''' <summary>
    ''' The projection runs again on every read, so code that reads VendorTrainingLocations
    ''' repeatedly, for example inside a loop, rebuilds the whole list each time.
    ''' </summary>
    Public Shared ReadOnly Property VendorTrainingLocations() As IList(Of ViewModel.Lookup.VendorTrainingLocation)
        Get
            m_VendorTrainingLocations = (From _VendorTrainingLocation In m_Configuration.VendorTrainingLocations Select New ViewModel.Lookup.VendorTrainingLocation(_VendorTrainingLocation)).ToList
            Return m_VendorTrainingLocations
        End Get
    End Property

    Public Shared ReadOnly Property WicCategories() As IList(Of ViewModel.Lookup.WicCategory)
        Get
            ' Unlike the getters above, this one builds the list only while m_WicCategories is
            ' Nothing and returns the same instance afterwards. Later changes to
            ' m_Configuration.WICCategories are therefore not reflected until the field is set
            ' back to Nothing.
            If (m_WicCategories Is Nothing) Then
                m_WicCategories = (From _WCM In m_Configuration.WICCategories Select New ViewModel.Lookup.WicCategory(_WCM)).ToList
            End If

            Return m_WicCategories
        End Get
    End Property

    Public Shared ReadOnly Property MaritalStatuses() As IList(Of ViewModel.Lookup.MaritalStatus)
        Get
            ' This uses the same build-once check as WicCategories, so the first read fixes the
            ' marital status list. Items keep their reference identity across reads, so an item
            ' selected from one read is the same object as that entry in any later read.
            If (m_MaritalStatuses Is Nothing) Then
                m_MaritalStatuses = (From _WCM In m_Configuration.MaritalStatuses Select New ViewModel.Lookup.MaritalStatus(_WCM)).ToList
            End If

            Return m_MaritalStatuses
        End Get
    End Property
#End Region

End Class
