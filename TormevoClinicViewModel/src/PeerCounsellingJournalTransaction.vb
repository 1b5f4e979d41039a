' Builds a display record for a breastfeeding peer counseling journal entry. Initialize fetches
' the counseling record by the passed row's ActivityId. It takes the contact date, contact type
' and instruction text from that record, and the activity, participant and staff from the row. The
' instruction becomes the comment, and the comment date is filled only when there is instruction
' text.
Imports Tormevo.Model

Public Class PeerCounsellingJournalTransaction
    Inherits ViewModelBase
    Private m_ContactDate As Date
    Private m_TypeofContact As String
    ''' <summary>
    ''' Nullable here so an entry with no instruction can leave the comment date empty.
    ''' </summary>
    Private m_CommentDate As Date?
    Private m_CommentDescription As String
    Private m_StaffName As String
    Private m_PeerCounselingDetail As BreastFeedingPeerCounseling
    Private m_ActivityDescription As String
    Private m_ParticipantName As String


    Public Property ContactDate() As Date
        Get
            Return m_ContactDate
        End Get
        Set(ByVal Value As Date)
            m_ContactDate = value
        End Set
    End Property
    Public Property CommentDate() As Date?
        Get
            Return m_CommentDate
        End Get
        Set(ByVal Value As Date?)
            m_CommentDate = value
        End Set
    End Property
    Public Property TypeofContact() As String
        Get
            Return m_TypeofContact
        End Get
        Set(ByVal Value As String)
            m_TypeofContact = value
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
        Set(ByVal Value As String)
            m_ActivityDescription = Value
        End Set
    End Property
    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal Value As String)
            m_ParticipantName = Value
        End Set
    End Property
    Public Property PeerCounselingDetail() As BreastFeedingPeerCounseling
        Get
            Return m_PeerCounselingDetail
        End Get
        Set(ByVal Value As BreastFeedingPeerCounseling)
            m_PeerCounselingDetail = value
        End Set
    End Property

    Sub New(PeerCounselingDetail As JournalTransactionHistory)

        Initialize(PeerCounselingDetail)

    End Sub

    Sub Initialize(PeerCouselingDetail As JournalTransactionHistory)
        ' Used only to call the lookup; the passed row supplies the ActivityId.
        Dim _TrackingNotesDetail As New JournalTransactionHistory

        m_PeerCounselingDetail = New BreastFeedingPeerCounseling
        m_PeerCounselingDetail = _TrackingNotesDetail.GetPeerInformation(PeerCouselingDetail.ActivityId)
        ' Read through .Value, so a counseling record without a contact date throws
        ' InvalidOperationException instead of giving a default.
        m_ContactDate = m_PeerCounselingDetail.ContactDate.Value
        ' A record with no ContactType object raises NullReferenceException here.
        m_TypeofContact = m_PeerCounselingDetail.ContactType.Name
        m_ActivityDescription = PeerCouselingDetail.ActivityDescription
        m_ParticipantName = PeerCouselingDetail.IndividualName

        m_CommentDescription = m_PeerCounselingDetail.Instruction
        ' With instruction text such as "follow up", the comment date becomes the contact date;
        ' with Nothing or an empty string it stays Nothing.
        If Not String.IsNullOrEmpty(m_CommentDescription) Then
            m_CommentDate = m_PeerCounselingDetail.ContactDate.Value
        End If
        m_StaffName = PeerCouselingDetail.WICStaffNameModified
    End Sub

End Class
