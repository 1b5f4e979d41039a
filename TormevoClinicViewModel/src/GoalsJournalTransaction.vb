' Builds a display record for a care plan goal journal entry by fetching the full goal assignment
' behind it. Initialize takes only the ActivityId from the passed history row to fetch the
' assigned goal. It then uses that record's CarePlanGoalID to look up the goal itself for its
' name. Dates and outcome come from the assigned goal, while activity, participant and staff come
' from the row. The two lookups must run in this order because the second needs the ID returned by
' the first.
Imports Tormevo.Model

Public Class GoalsJournalTransaction
    Inherits ViewModelBase
    Private m_ContactDate As Date
    Private m_TopicDescription As String
    Private m_Outcome As String
    Private m_OutcomeDate As Date?
    ''' <summary>
    ''' Initialize does not set the comment date or description; they keep their defaults unless
    ''' assigned through their properties.
    ''' </summary>
    Private m_CommentDate As Date
    Private m_CommentDescription As String
    Private m_StaffName As String
    Private m_CarePlanGoalAssignedDetail As CarePlanGoalAssigned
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
    Public Property TopicDescription() As String
        Get
            Return m_TopicDescription
        End Get
        Set(ByVal Value As String)
            m_TopicDescription = value
        End Set
    End Property
    Public Property Outcome() As String
        Get
            Return m_Outcome
        End Get
        Set(ByVal Value As String)
            m_Outcome = value
        End Set
    End Property
    Public Property OutcomeDate() As Date?
        Get
            Return m_OutcomeDate
        End Get
        Set(ByVal Value As Date?)
            m_OutcomeDate = value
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
    Public Property CarePlanGoalAssignedDetail() As CarePlanGoalAssigned
        Get
            Return m_CarePlanGoalAssignedDetail
        End Get
        Set(ByVal value As CarePlanGoalAssigned)
            m_CarePlanGoalAssignedDetail = value
        End Set
    End Property

    ''' <summary>
    ''' The argument is a journal history row, not an assigned goal; Initialize fetches the assigned
    ''' goal from it.
    ''' </summary>
    Sub New(CarePlanGoalAssignedDetail As JournalTransactionHistory)

        Initialize(CarePlanGoalAssignedDetail)
    End Sub

    Sub Initialize(CarePlanGoalAssignedDetail As JournalTransactionHistory)
        ' A new history object serves only to call the goal lookup; the passed row supplies the
        ' ActivityId key.
        Dim _TrackingNotesDetail As New JournalTransactionHistory

        m_CarePlanGoalAssignedDetail = New CarePlanGoalAssigned
        m_CarePlanGoalAssignedDetail = _TrackingNotesDetail.GetGoalsInformation(CarePlanGoalAssignedDetail.ActivityId)
        ' If the first lookup returned Nothing, reading CarePlanGoalID here raises
        ' NullReferenceException before any display field is set.
        Dim oCarePlanGoal As CarePlanGoal = CarePlanGoal.GetCarePlanGoal(m_CarePlanGoalAssignedDetail.CarePlanGoalID)
        m_ContactDate = m_CarePlanGoalAssignedDetail.AssignedDate
        m_TopicDescription = oCarePlanGoal.Name
        ' Reads through CarePlanGoalOutcome, so an assigned goal with no outcome object raises
        ' NullReferenceException here.
        m_Outcome = m_CarePlanGoalAssignedDetail.CarePlanGoalOutcome.Name
        ' Kept as Date? so an absent outcome date can remain Nothing.
        m_OutcomeDate = m_CarePlanGoalAssignedDetail.OutcomeDate
        m_ActivityDescription = CarePlanGoalAssignedDetail.ActivityDescription
        m_ParticipantName = CarePlanGoalAssignedDetail.IndividualName
        m_StaffName = CarePlanGoalAssignedDetail.WICStaffNameModified
    End Sub

End Class
