' Exposes the shared configuration's lookup collections as lists of view-model wrappers for
' income, bloodwork, breastfeeding, contact and related pick lists. Every property follows one
' pattern: on each read it projects the matching m_Configuration collection through the wrapper's
' constructor, materializes the result with ToList, writes it into a shared field and returns that
' list. Nothing is cached between reads, so each field holds whatever the most recent read built,
' and m_Configuration must be set before any property is read. The properties share no other state
' and may be read in any order.
Imports System.Transactions
Imports Tormevo.Clinic.ViewModel.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports System.Collections.Generic
Imports System.Linq
Imports Tormevo.Model.Model
Imports Tormevo.Framework.Configuration

Partial Public Class ConfigurationVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Each read builds new MigrantStatus instances, so two reads return different list and item
    ''' references; code that matches a selected item against a list by reference must take both
    ''' from the same read.
    ''' </summary>
    Public Shared ReadOnly Property MigrantStatuses As IList(Of MigrantStatus)
        Get
            ' An empty configuration collection yields an empty list; a Nothing collection makes
            ' Select throw ArgumentNullException, and an unset m_Configuration throws
            ' NullReferenceException.
            m_MigrantStatuses = m_Configuration.MigrantStatuses.Select(Function(_WCM) New MigrantStatus(_WCM)).ToList()
            Return m_MigrantStatuses
        End Get
    End Property
    Public Shared ReadOnly Property VoterRegistrations As IList(Of VoterRegistration)
        Get
            ' Select and ToList keep the source order, so the list's indices match positions in
            ' m_Configuration.VoterRegistrations at the moment of the read.
            m_VoterRegistrations = m_Configuration.VoterRegistrations.Select(Function(_WCM) New VoterRegistration(_WCM)).ToList()
            Return m_VoterRegistrations
        End Get
    End Property
    Public Shared ReadOnly Property ProofsOfFosterCare As IList(Of ProofOfFosterCare)
        Get
            m_ProofsOfFosterCare = m_Configuration.ProofsOfFosterCare.Select(Function(_WCM) New ProofOfFosterCare(_WCM)).ToList()
            Return m_ProofsOfFosterCare
        End Get
    End Property
    Public Shared ReadOnly Property ZeroIncomeReasons As IList(Of ZeroIncomeReasonVM)
        Get
            m_ZeroIncomeReasons = m_Configuration.ZeroIncomeReasons.Select(Function(_WCM) New ZeroIncomeReasonVM(_WCM)).ToList()
            Return m_ZeroIncomeReasons
        End Get
    End Property
    Public Shared ReadOnly Property IncomeSources As IList(Of IncomeSource)
        Get
            m_IncomeSources = m_Configuration.IncomeSources.Select(Function(_WCM) New IncomeSource(_WCM)).ToList()
            Return m_IncomeSources
        End Get
    End Property
    Public Shared ReadOnly Property IncomeProofs As IList(Of IncomeProof)
        Get
            m_IncomeProofs = m_Configuration.IncomeProofs.Select(Function(_WCM) New IncomeProof(_WCM)).ToList()
            Return m_IncomeProofs
        End Get
    End Property
    Public Shared ReadOnly Property BioChemicalReferralSources As IList(Of BioChemicalReferralSource)
        Get
            ' The backing field here is m_BloodworkReferralSources, which does not match the
            ' property's name, so a search for the property's name will not find where the list is
            ' stored.
            m_BloodworkReferralSources = m_Configuration.BioChemicalReferralSources.Select(Function(_WCM) New BioChemicalReferralSource(_WCM)).ToList()
            Return m_BloodworkReferralSources
        End Get
    End Property
    Public Shared ReadOnly Property BloodworkExemptReasons As IList(Of BloodworkExemptReason)
        Get
            m_BloodworkExemptReasons = m_Configuration.BloodworkExemptReasons.Select(Function(_WCM) New BloodworkExemptReason(_WCM)).ToList()
            Return m_BloodworkExemptReasons
        End Get
    End Property
    Public Shared ReadOnly Property BloodworkDeferredReasons As IList(Of BloodworkDeferredReason)
        Get
            m_BloodworkDeferredReasons = m_Configuration.BloodworkDeferredReasons.Select(Function(_WCM) New BloodworkDeferredReason(_WCM)).ToList()
            Return m_BloodworkDeferredReasons
        End Get
    End Property
    Public Shared ReadOnly Property HeightWeightDeferredReasons As IList(Of HeightWeightDeferredReason)
        Get
            m_HeightWeightDeferredReasons = m_Configuration.HeightWeightDeferredReasons.Select(Function(_WCM) New HeightWeightDeferredReason(_WCM)).ToList()
            Return m_HeightWeightDeferredReasons
        End Get
    End Property
    Public Shared ReadOnly Property DeliveryTypes As IList(Of DeliveryType)
        Get
            m_DeliveryTypes = m_Configuration.DeliveryTypes.Select(Function(_WCM) New DeliveryType(_WCM)).ToList()
            Return m_DeliveryTypes
        End Get
    End Property
    Public Shared ReadOnly Property CellPhoneCarriers As IList(Of CellPhoneCarrier)
        Get
            m_CellPhoneCarriers = m_Configuration.CellPhoneCarriers.Select(Function(_WCM) New CellPhoneCarrier(_WCM)).ToList()
            Return m_CellPhoneCarriers
        End Get
    End Property
    Public Shared ReadOnly Property ResidenceProofs As IList(Of ResidenceProof)
        Get
            m_ResidenceProofs = m_Configuration.ResidenceProofs.Select(Function(_WCM) New ResidenceProof(_WCM)).ToList()
            Return m_ResidenceProofs
        End Get
    End Property
    Public Shared ReadOnly Property ProofOfPregnancies As IList(Of ProofOfPregnancy)
        Get
            ' Reads the singular-named m_Configuration.ProofOfPregnancy; the plural form appears
            ' only on this property and its field.
            m_ProofOfPregnancies = m_Configuration.ProofOfPregnancy.Select(Function(_WCM) New ProofOfPregnancy(_WCM)).ToList()
            Return m_ProofOfPregnancies
        End Get
    End Property
    Public Shared ReadOnly Property BreastFeedingComplications As IList(Of BreastFeedingComplication)
        Get
            m_BreastFeedingComplications = m_Configuration.BreastFeedingComplications.Select(Function(_WCM) New BreastFeedingComplication(_WCM)).ToList()
            Return m_BreastFeedingComplications
        End Get
    End Property
    Public Shared ReadOnly Property BreastFeedingFrequencies As IList(Of BreastFeedingFrequency)
        Get
            ' The configuration member is spelled BreastfeedingFrequencies with a lower-case f,
            ' unlike the property's casing; Visual Basic resolves names case-insensitively, so
            ' both spellings bind to the same member.
            m_BreastFeedingFrequencies = m_Configuration.BreastfeedingFrequencies.Select(Function(_WCM) New BreastFeedingFrequency(_WCM)).ToList()
            Return m_BreastFeedingFrequencies
        End Get
    End Property

    Public Shared ReadOnly Property BreastFeedingStoppedReasons As IList(Of BreastFeedingStoppedReason)
        Get
            m_BreastFeedingStoppedReasons = m_Configuration.BreastfeedingStoppedReasons.Select(Function(_WCM) New BreastFeedingStoppedReason(_WCM)).ToList()
            Return m_BreastFeedingStoppedReasons
        End Get
    End Property
    ''' <summary>
    ''' Property and element type share the name TVVideoViewing; inside As IList(Of TVVideoViewing)
    ''' and New TVVideoViewing the name is in a type context and resolves to the type, not the
    ''' property.
    ''' </summary>
    Public Shared ReadOnly Property TVVideoViewing As IList(Of TVVideoViewing)
        Get
            m_TVVideoViewing = m_Configuration.TVVideoViewing.Select(Function(_WCM) New TVVideoViewing(_WCM)).ToList()
            Return m_TVVideoViewing
        End Get
    End Property
    Public Shared ReadOnly Property PhysicalActivity As IList(Of PhysicalActivity)
        Get
            m_PhysicalActivity = m_Configuration.PhysicalActivity.Select(Function(_WCM) New PhysicalActivity(_WCM)).ToList()
            Return m_PhysicalActivity
        End Get
    End Property
    Public Shared ReadOnly Property ManufacturerTypes As IList(Of ManufacturerType)
        Get
            m_ManufacturerTypes = m_Configuration.ManufacturerTypes.Select(Function(_WCM) New ManufacturerType(_WCM)).ToList()
            Return m_ManufacturerTypes
        End Get
    End Property
    Public Shared ReadOnly Property PhoneTypes As IList(Of PhoneType)
        Get
            m_PhoneTypes = m_Configuration.PhoneTypes.Select(Function(_WCM) New PhoneType(_WCM)).ToList()
            Return m_PhoneTypes
        End Get
    End Property
    Public Shared ReadOnly Property ReferralRefusedReason As IList(Of ReferralRefusedReason)
        Get
            ' Stores into m_ReferralRefused; as with the other properties, the field is
            ' overwritten on every read, so holding on to the returned list is the way to keep a
            ' stable set of items.
            m_ReferralRefused = m_Configuration.ReferralRefusedReason.Select(Function(_WCM) New ReferralRefusedReason(_WCM)).ToList()
            Return m_ReferralRefused
        End Get
    End Property
End Class
