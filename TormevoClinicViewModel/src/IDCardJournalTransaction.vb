' Builds a display record for an ID card issuance journal entry. Initialize uses the passed
' history row's ActivityId to fetch the card issuance record and keeps that record in
' CardIssuanceDetail. It takes the issue date and family ID from that record, while activity,
' participant and staff names come straight from the row.
Imports Tormevo.Model

Public Class IDCardJournalTransaction
    Inherits ViewModelBase
    Private m_IDIssueDate As Date
    Private m_FamilyID As Integer
    ''' <summary>
    ''' Initialize does not set the comment date or description; they keep their defaults unless
    ''' assigned.
    ''' </summary>
    Private m_CommentDate As Date
    Private m_CommentDescription As String
    Private m_StaffName As String
    Private m_CardIssuanceDetail As CardIssuance
    Private m_ActivityDescription As String
    Private m_ParticipantName As String
    Public Property IDIssueDate() As Date
        Get
            Return m_IDIssueDate
        End Get
        Set(ByVal Value As Date)
            m_IDIssueDate = value
        End Set
    End Property
    Public Property FamilyID() As Integer
        Get
            Return m_FamilyID
        End Get
        Set(ByVal Value As Integer)
            m_FamilyID = value
        End Set
    End Property
    Public Property CommentDate() As Date
        Get
            Return m_CommentDate
        End Get
        Set(ByVal Value As Date)
            m_CommentDate = value
        End Set
    End Property
    Public Property CommentDescription() As String
        Get
            Return m_CommentDescription
        End Get
        Set(ByVal Value As String)
            m_CommentDescription = value
        End Set
    End Property
    Public Property StaffName() As String
        Get
            Return m_StaffName
        End Get
        Set(ByVal Value As String)
            m_StaffName = value
        End Set
    End Property
    Public Property ActivityDescription() As String
        Get
            Return m_ActivityDescription
        End Get
        Set(ByVal value As String)
            m_ActivityDescription = value
        End Set
    End Property
    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal value As String)
            m_ParticipantName = value
        End Set
    End Property
    Public Property CardIssuanceDetail() As CardIssuance
        Get
            Return m_CardIssuanceDetail
        End Get
        Set(ByVal value As CardIssuance)
            m_CardIssuanceDetail = value
        End Set
    End Property

    Sub New(CardIssuanceDetail As JournalTransactionHistory)

        Initialize(CardIssuanceDetail)
    End Sub

    Sub Initialize(CardIssuanceDetail As JournalTransactionHistory)
        ' This instance exists only to run the lookup; the row passed in provides the ActivityId
        ' key.
        Dim _TrackingNotesDetail As New JournalTransactionHistory
        m_CardIssuanceDetail = New CardIssuance
        ' A Nothing result from the lookup would raise NullReferenceException on the next line,
        ' when CreatedDate is read.
        m_CardIssuanceDetail = _TrackingNotesDetail.GetIDEBTCardIssuanceInformation(CardIssuanceDetail.ActivityId)
        ' The time is dropped: a record created at 16:45 gives midnight of that same day as the
        ' issue date.
        m_IDIssueDate = m_CardIssuanceDetail.CreatedDate.Date
        ' Unlike the row-based fields below, the family ID comes from the fetched issuance record.
        m_FamilyID = m_CardIssuanceDetail.FamilyID
        m_ActivityDescription = CardIssuanceDetail.ActivityDescription
        m_ParticipantName = CardIssuanceDetail.IndividualName
        m_StaffName = CardIssuanceDetail.WICStaffNameModified
    End Sub

End Class
