Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Business.ServiceLayer
Imports Tormevo.Framework.Views
Imports Tormevo.Framework.Composite.Events
Imports Tormevo.Framework.Services.Interfaces
Imports Tormevo.Common.ServiceLocator
''' <summary>
''' Journal detail for a certification activity. It flattens the certification into display fields:
''' dates, risk as text, priority, category, termination and signature.
''' </summary>
Public Class JournalTransactionCertificationDetail
    Inherits ViewModelBase

#Region "Private Variables"
    ''' <summary>
    ''' Every field is filled by Initialize from the certification lookup, the journal entry, and
    ''' the termination and signature lookups.
    ''' </summary>
    Private m_StartDate As DateTime
    Private m_EndDate As DateTime
    Private m_IsHighRisk As String
    Private m_PriorityLevel As String
    Private m_WicCategory As String
    Private m_StaffName As String
    Private m_TerminationDate As DateTime
    Private m_TerminationReason As String
    ''' <summary>
    ''' The certification as read by GetCertificationInformation for the journal entry's ActivityId.
    ''' </summary>
    Private m_CertificationDetails As Certification
    Private m_Signature As CertificationSignature
    Private m_ActivityDescription As String
    Private m_ParticipantName As String
#End Region

#Region "Property"

    ''' <summary>
    ''' This setter, like the other setters below, only stores the value and raises no
    ''' PropertyChanged, so a bound view does not see later assignments.
    ''' </summary>
    Public Property StartDate As DateTime
        Get
            Return m_StartDate
        End Get
        Set(value As DateTime)
            m_StartDate = value
        End Set
    End Property

    Public Property EndDate As DateTime
        Get
            Return m_EndDate
        End Get
        Set(value As DateTime)
            m_EndDate = value
        End Set
    End Property

    Public Property TerminationDate As DateTime
        Get
            Return m_TerminationDate
        End Get
        Set(value As DateTime)
            m_TerminationDate = value
        End Set
    End Property

    Public Property WicCategory As String
        Get
            Return m_WicCategory
        End Get
        Set(value As String)
            m_WicCategory = value
        End Set
    End Property

    Public Property IsHighRisk As String
        Get
            Return m_IsHighRisk
        End Get
        Set(value As String)
            m_IsHighRisk = value
        End Set
    End Property
    Public Property PriorityLevel As String
        Get
            Return m_PriorityLevel
        End Get
        Set(value As String)
            m_PriorityLevel = value
        End Set
    End Property
    Public Property StaffName As String
        Get
            Return m_StaffName
        End Get
        Set(value As String)
            m_StaffName = value
        End Set
    End Property
    Public Property TerminationReason As String
        Get
            Return m_TerminationReason
        End Get
        Set(value As String)
            m_TerminationReason = value
        End Set
    End Property
    Public Property ActivityDescription As String
        Get
            Return m_ActivityDescription
        End Get
        Set(value As String)
            m_ActivityDescription = value
        End Set
    End Property
    Public Property ParticipantName As String
        Get
            Return m_ParticipantName
        End Get
        Set(value As String)
            m_ParticipantName = value
        End Set
    End Property

    Public Property CertificationDetails As Certification
        Get
            Return m_CertificationDetails
        End Get
        Set(value As Certification)
            m_CertificationDetails = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; Initialize sets it and announces the change itself.
    ''' </summary>
    Public ReadOnly Property Signature As CertificationSignature
        Get
            Return m_Signature
        End Get
    End Property
#End Region

#Region "Constructors"

    ''' <summary>
    ''' The argument is a journal history entry rather than a certification; its ActivityId selects
    ''' the certification to show.
    ''' </summary>
    Public Sub New(Certification As JournalTransactionHistory)
        Initialize(Certification)
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Calling this again overwrites each field, except that TerminationDate and TerminationReason
    ''' keep their earlier values when no termination record is found.
    ''' </summary>
    Public Sub Initialize(Certification As JournalTransactionHistory)
        ' A fresh instance is used only to call GetCertificationInformation; the passed entry
        ' supplies the ActivityId.
        Dim journalHistory As New JournalTransactionHistory
        m_CertificationDetails = New Tormevo.Model.Certification
        ' The lookup result replaces the Certification created on the line above.
        m_CertificationDetails = journalHistory.GetCertificationInformation(Certification.ActivityId)
        ' The code expects the lookup to return a certification, since every line that follows
        ' reads from it.
        m_StartDate = m_CertificationDetails.StartDate
        ' An updated end date, when present, takes precedence over the original end date.
        If m_CertificationDetails.UpdatedEndDate.HasValue Then
            m_EndDate = m_CertificationDetails.UpdatedEndDate.Value
        Else
            m_EndDate = m_CertificationDetails.EndDate
        End If

        ' High risk is shown as the text "Yes" or "No".
        If m_CertificationDetails.IsHighRisk Then
            m_IsHighRisk = "Yes"
        Else
            m_IsHighRisk = "No"
        End If

        ' Priority level and WIC category are both read by Name, so the certification must carry
        ' both.
        m_PriorityLevel = m_CertificationDetails.PriorityLevel.Name
        m_WicCategory = m_CertificationDetails.WicCategory.Name
        ' Description and participant name come from the journal entry, not from the
        ' certification.
        m_ActivityDescription = Certification.ActivityDescription
        m_ParticipantName = Certification.IndividualName

        Dim t_c As CertificationTermination
        ' Keyed by the looked-up certification's ID, not by the journal entry's ActivityId.
        t_c = Tormevo.Model.Certification.GetCertificationTermination(m_CertificationDetails.ID)
        ' With no termination record, TerminationDate stays DateTime.MinValue and
        ' TerminationReason stays Nothing.
        If t_c IsNot Nothing Then
            m_TerminationDate = t_c.TerminationDate
            ' The reason is shown by its Name, so a termination record must carry a reason.
            m_TerminationReason = t_c.TerminationReason.Name
        End If

        ' Staff name comes from the journal entry's WICStaffNameModified.
        m_StaffName = Certification.WICStaffNameModified

        ' The signature is looked up only when the certification has a signature ID. Otherwise it
        ' is Nothing.
        m_Signature = If(CertificationDetails.CertificationSignatureID.HasValue, CertificationSignature.GetCertificationSignaturebyId(CertificationDetails.CertificationSignatureID.Value), Nothing)
        ' Signature has no setter, so the change is announced here.
        RaisePropertyChanged("Signature")
    End Sub
#End Region

End Class
