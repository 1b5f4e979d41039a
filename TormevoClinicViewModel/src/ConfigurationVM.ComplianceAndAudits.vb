' Exposes reference lists for deactivation, certification, customer service, compliance buys,
' inventory audits and hearings as Shared read-only properties that every ConfigurationVM instance
' shares. Most getters read one collection from the shared m_Configuration, wrap each element in
' the matching Lookup type, store the list in a shared backing field and return it. One getter
' returns plain IDs instead of wrappers. No getter reuses an earlier result, so m_Configuration
' must be assigned before any property is read, and each read reflects its current contents.
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Linq
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework.Events
Imports Tormevo.Model

Partial Public Class ConfigurationVM
    Inherits ViewModelBase


    ''' <summary>
    ''' The list is rebuilt on every read. Select creates a new Lookup.DeactivateReason for each
    ''' configuration item and ToList materialises them, so two reads return different list
    ''' instances holding different wrapper objects. The shared field keeps only the most recent
    ''' list.
    ''' </summary>
    Public Shared ReadOnly Property DeactivateReason As IList(Of Lookup.DeactivateReason)
        Get
            m_DeactivateReason = m_Configuration.DeactivateReason.Select(Function(_WCM) New Lookup.DeactivateReason(_WCM)).ToList
            Return m_DeactivateReason
        End Get
    End Property
    ''' <summary>
    ''' Follows the same rebuild-on-read pattern. An empty configuration collection yields an empty
    ''' list rather than Nothing, because ToList over no items still creates a list.
    ''' </summary>
    Public Shared ReadOnly Property CertificationTerminationReasons As IList(Of Lookup.CertificationTerminationReason)
        Get
            m_CertificationTerminationReasons = m_Configuration.CertificationTerminationReasons.Select(Function(_WCM) New Lookup.CertificationTerminationReason(_WCM)).ToList
            Return m_CertificationTerminationReasons
        End Get
    End Property
    Public Shared ReadOnly Property CertificationReinstatementReasons As IList(Of Lookup.CertificationReinstatementReason)
        Get
            m_CertificationReinstatementReasons = m_Configuration.CertificationReinstatementReasons.Select(Function(_WCM) New Lookup.CertificationReinstatementReason(_WCM)).ToList
            Return m_CertificationReinstatementReasons
        End Get
    End Property
    Public Shared ReadOnly Property CarePlanGoalOutcomes As IList(Of Lookup.CarePlanGoalOutcome)
        Get
            m_CarePlanGoalOutcomes = m_Configuration.CarePlanGoalOutcomes.Select(Function(_WCM) New Lookup.CarePlanGoalOutcome(_WCM)).ToList
            Return m_CarePlanGoalOutcomes
        End Get
    End Property

    ''' <summary>
    ''' Items keep the order of the configuration collection, since Select and ToList preserve
    ''' source order.
    ''' </summary>
    Public Shared ReadOnly Property LengthWeightReferralSources As IList(Of Lookup.LengthWeightReferralSource)
        Get
            m_LengthWeightReferralSources = m_Configuration.LengthWeightReferralSources.Select(Function(_WCM) New Lookup.LengthWeightReferralSource(_WCM)).ToList
            Return m_LengthWeightReferralSources
        End Get
    End Property
    Public Shared ReadOnly Property VendorOwnershipTypes As IList(Of Lookup.VendorOwnershipType)
        Get
            m_VendorOwnershipTypes = m_Configuration.VendorOwnershipTypes.Select(Function(_WCM) New Lookup.VendorOwnershipType(_WCM)).ToList
            Return m_VendorOwnershipTypes
        End Get
    End Property
    Public Shared ReadOnly Property CustomerServiceIssueTypes As IList(Of Lookup.CustomerServiceIssueType)
        Get
            m_CustomerServiceIssueTypes = m_Configuration.CustomerServiceIssueTypes.Select(Function(_WCM) New Lookup.CustomerServiceIssueType(_WCM)).ToList
            Return m_CustomerServiceIssueTypes
        End Get
    End Property
    Public Shared ReadOnly Property CustomerServiceIssueResolutionTypes As IList(Of Lookup.CustomerServiceIssueResolutionType)
        Get
            m_CustomerServiceIssueResolutionTypes = m_Configuration.CustomerServiceIssueResolutionTypes.Select(Function(_WCM) New Lookup.CustomerServiceIssueResolutionType(_WCM)).ToList
            Return m_CustomerServiceIssueResolutionTypes
        End Get
    End Property

    ''' <summary>
    ''' The property name does not match its source. It reads PeerGroupOverrideReasons and wraps
    ''' each item as a PeerGroupAssignmentManualOverrideReason.
    ''' </summary>
    Public Shared ReadOnly Property OverrideReasons() As IList(Of Lookup.PeerGroupAssignmentManualOverrideReason)
        Get

            m_OverrideReasons = m_Configuration.PeerGroupOverrideReasons _
            .Select(Function(_Item) New Lookup.PeerGroupAssignmentManualOverrideReason(_Item)).ToList()
            Return m_OverrideReasons

        End Get
    End Property
    Public Shared ReadOnly Property ApplicationInEligibilityReasons() As IList(Of Lookup.ApplicationInEligibilityReason)
        Get
            m_ApplicationInEligibilityReasons = m_Configuration.ApplicationInEligibilityReasons _
            .Select(Function(_AppIER) New Lookup.ApplicationInEligibilityReason(_AppIER)).ToList
            Return m_ApplicationInEligibilityReasons
        End Get
    End Property

    ''' <summary>
    ''' The backing field is overwritten on each read. A list handed out earlier is no longer the
    ''' one held in m_MonitoringVisitObservations once another read has happened.
    ''' </summary>
    Public Shared ReadOnly Property MonitoringVisitObservations As IList(Of Lookup.MonitoringVisitObservation)
        Get
            m_MonitoringVisitObservations = m_Configuration.MonitoringVisitObservations _
            .Select(Function(_MonitoringVisitObservation) New Lookup.MonitoringVisitObservation(_MonitoringVisitObservation)).ToList()
            Return m_MonitoringVisitObservations
        End Get
    End Property

    Public Shared ReadOnly Property SourcesOfDrinkingWater As IList(Of Lookup.SourceOfDrinkingWater)
        Get
            m_SourcesOfDrinkingWater = m_Configuration.SourcesOfDrinkingWater _
            .Select(Function(_Source) New Lookup.SourceOfDrinkingWater(_Source)).ToList
            Return m_SourcesOfDrinkingWater
        End Get
    End Property

    Public Shared ReadOnly Property InvestigationStatuses As IList(Of Lookup.InvestigationStatus)
        Get
            m_InvestigationStatuses = m_Configuration.InvestigationStatuses _
            .Select(Function(_InvestigationStatus) New Lookup.InvestigationStatus(_InvestigationStatus)).ToList
            Return m_InvestigationStatuses
        End Get
    End Property

    ''' <summary>
    ''' Compliance buy assessments are not filtered by IsActive, so inactive entries are returned
    ''' along with active ones. This differs from InventoryAuditAssessments below.
    ''' </summary>
    Public Shared ReadOnly Property ComplianceBuyAssessments As IList(Of Lookup.ComplianceBuyAssessment)
        Get
            m_ComplianceBuyAssessments = m_Configuration.ComplianceBuyAssessments _
            .Select(Function(_ComplianceBuyAssessment) New Lookup.ComplianceBuyAssessment(_ComplianceBuyAssessment)).ToList
            Return m_ComplianceBuyAssessments
        End Get
    End Property

    Public Shared ReadOnly Property ComplianceBuyStatuses As IList(Of Lookup.ComplianceBuyStatus)
        Get
            m_ComplianceBuyStatuses = m_Configuration.ComplianceBuyStatuses _
            .Select(Function(_ComplianceBuyStatus) New Lookup.ComplianceBuyStatus(_ComplianceBuyStatus)).ToList
            Return m_ComplianceBuyStatuses
        End Get
    End Property

    ''' <summary>
    ''' This getter filters before wrapping. Only items whose IsActive is True are projected, so
    ''' inactive assessments never appear in the returned list, although they remain in
    ''' m_Configuration.
    ''' </summary>
    Public Shared ReadOnly Property InventoryAuditAssessments As IList(Of Lookup.InventoryAuditAssessment)
        Get
            m_InventoryAuditAssessments = m_Configuration.InventoryAuditAssessments _
            .Where(Function(_InventoryAuditAssessment) _InventoryAuditAssessment.IsActive = True) _
            .Select(Function(_InventoryAuditAssessment) New Lookup.InventoryAuditAssessment(_InventoryAuditAssessment)).ToList
            Return m_InventoryAuditAssessments
        End Get
    End Property

    ''' <summary>
    ''' Returns raw IDs rather than Lookup wrappers and assigns no shared field. It applies the same
    ''' active-only filter as InventoryAuditAssessments and adds AssessmentTypeID = 2, so its IDs
    ''' are always a subset of the IDs behind that list. For example, given (ID 5, active, type 2),
    ''' (ID 6, active, type 1) and (ID 7, inactive, type 2), this returns [5], while
    ''' InventoryAuditAssessments wraps 5 and 6.
    ''' </summary>
    Public Shared ReadOnly Property FailedInventoryAuditAssessmentIDs As IList(Of Integer)
        Get
            Return m_Configuration.InventoryAuditAssessments _
                .Where(Function(_InventoryAuditAssessment) _InventoryAuditAssessment.IsActive = True AndAlso _InventoryAuditAssessment.AssessmentTypeID = 2) _
                .Select(Function(_InventoryAuditAssessment) _InventoryAuditAssessment.ID).ToList
        End Get
    End Property

    ''' <summary>
    ''' Inventory audit statuses have no IsActive filter, so every configured status is returned.
    ''' </summary>
    Public Shared ReadOnly Property InventoryAuditStatuses As IList(Of Lookup.InventoryAuditStatus)
        Get
            m_InventoryAuditStatuses = m_Configuration.InventoryAuditStatuses _
            .Select(Function(_InventoryAuditStatus) New Lookup.InventoryAuditStatus(_InventoryAuditStatus)).ToList
            Return m_InventoryAuditStatuses
        End Get
    End Property

    ''' <summary>
    ''' Each read creates new HearingType objects. A reference comparison between items from two
    ''' separate reads therefore never matches, even when both wrap the same configuration item.
    ''' </summary>
    Public Shared ReadOnly Property HearingTypes() As IList(Of Lookup.HearingType)
        Get
            m_HearingTypes = m_Configuration.HearingTypes _
            .Select(Function(_HearingType) New Lookup.HearingType(_HearingType)).ToList()
            Return m_HearingTypes
        End Get
    End Property

    ''' <summary>
    ''' Uses the same unfiltered pattern as HearingTypes. If the HearingReasons collection on
    ''' m_Configuration is Nothing, the member access throws before any list is built.
    ''' </summary>
    Public Shared ReadOnly Property HearingReasons() As IList(Of Lookup.HearingReason)
        Get
            m_HearingReasons = m_Configuration.HearingReasons _
            .Select(Function(_HearingReason) New Lookup.HearingReason(_HearingReason)).ToList()
            Return m_HearingReasons
        End Get
    End Property

End Class
