' Turns one card journal history row into a flat record of card issue or deactivation fields for
' display. The constructor hands the row to Initialize, which always copies the family ID and then
' picks its source fields by the row's ActivityId. A positive ID fills the deactivation reason,
' occurrence date, card number from AdditionalInfo, activity, participant and staff. Zero or less
' fills only the card number and holder, from CardNumber and CardHolder. No further lookup is
' made; every value comes from the passed row.
Imports Tormevo.Model

Public Class EBTCardJournalTransaction
    Inherits ViewModelBase
    Private m_CardIssueDate As Date
    Private m_CardDeactivation As String
    Private m_FamilyID As String
    Private m_EBTPAN As String
    Private m_CommentDate As Date
    Private m_CommentDescription As String
    Private m_StaffName As String
    ''' <summary>
    ''' Initialize sets neither this nor the deactivation detail below; they hold a value only when
    ''' a caller assigns it through the property.
    ''' </summary>
    Private m_CardIssuanceDetail As CardIssuance
    Private m_CardDeactivationDetail As CardDeactivation
    Private m_ActivityDescription As String
    Private m_ParticipantName As String
    Public Property CardIssueDate() As Date
        Get
            ' Only the day is kept. A stored time of
            ' 14:30 comes back as midnight of the same day.
            Return m_CardIssueDate.Date
        End Get
        Set(ByVal Value As Date)
            ' The field keeps the full date and time; only the getter drops the time.
            m_CardIssueDate = value
        End Set
    End Property
    Public Property CardDeactivation() As String
        Get
            Return m_CardDeactivation
        End Get
        Set(ByVal Value As String)
            m_CardDeactivation = value
        End Set
    End Property
    Public Property FamilyID() As String
        Get
            Return m_FamilyID
        End Get
        Set(ByVal Value As String)
            m_FamilyID = value
        End Set
    End Property

    Public Property EBTPAN() As String
        Get
            Return m_EBTPAN
        End Get
        Set(ByVal Value As String)
            m_EBTPAN = value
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

    Public Property CardDeactivationDetail() As CardDeactivation
        Get
            Return m_CardDeactivationDetail
        End Get
        Set(ByVal value As CardDeactivation)
            m_CardDeactivationDetail = value
        End Set
    End Property

    ''' <summary>
    ''' Each instance is filled here from a single history row.
    ''' </summary>
    Sub New(CardIssuanceDetail As JournalTransactionHistory)

        Initialize(CardIssuanceDetail)
    End Sub

    Sub Initialize(_CardIssuanceDetail As JournalTransactionHistory)
        'get FamilyID and EBTPAN from Opposite Entries
        m_FamilyID = _CardIssuanceDetail.FamilyWICId

        ' An ActivityId of 7 takes the first branch, and 0 or -1 takes the Else branch. In the
        ' Else branch the deactivation reason, activity, staff and issue date keep their defaults:
        ' Nothing for the strings and Date.MinValue for the date.
        If _CardIssuanceDetail.ActivityId > 0 Then

            m_CardDeactivation = _CardIssuanceDetail.DeactivateReason
            m_CardIssueDate = _CardIssuanceDetail.OccurrenceDate
            ' The card number comes from AdditionalInfo here but from CardNumber in the Else
            ' branch, so EBTPAN has two possible sources.
            m_EBTPAN = _CardIssuanceDetail.AdditionalInfo

            m_ActivityDescription = _CardIssuanceDetail.ActivityDescription
            m_ParticipantName = _CardIssuanceDetail.IndividualName
            m_StaffName = _CardIssuanceDetail.WICStaffNameModified
        Else

            m_EBTPAN = _CardIssuanceDetail.CardNumber
            m_ParticipantName = _CardIssuanceDetail.CardHolder

        End If

    End Sub

End Class
