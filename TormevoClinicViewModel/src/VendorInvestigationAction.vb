' Holds one vendor investigation action for display, filled from raw values by the constructor.
' The constructor derives a display name from the action type, defaults an empty status to
' "Closed" when a close date exists, and looks up the performer's name through AppUser.
' ThreadedCommentsVM builds its comments view model on first read from the stored thread id, so
' that id must be set before the first read.
Imports Tormevo.Model

Public Class VendorInvestigationAction
    Inherits ViewModelBase

    Private m_ActionType As InvestigationActionType
    Private m_ActionName As String
    Private m_ActionID As Integer
    Private m_ActionStatus As String
    Private m_ActionOpenDate As Date?
    Private m_ActionCloseDate As Date?
    Private m_ActionCommentThreadId As Integer?
    Private m_ActionPerformedBy As String
    ''' <summary>
    ''' Like the other properties below, the setter only stores the field and raises no change
    ''' notification.
    ''' </summary>
    Public Property ActionType() As InvestigationActionType
        Get
            Return m_ActionType
        End Get
        Set(value As InvestigationActionType)
            m_ActionType = value
        End Set
    End Property

    Public Property ActionName() As String
        Get
            Return m_ActionName
        End Get
        Set(value As String)
            m_ActionName = value
        End Set
    End Property

    Public Property ActionID() As Integer
        Get
            Return m_ActionID
        End Get
        Set(value As Integer)
            m_ActionID = value
        End Set
    End Property

    Public Property ActionStatus() As String
        Get
            Return m_ActionStatus
        End Get
        Set(value As String)
            m_ActionStatus = value
        End Set
    End Property

    Public Property ActionOpenDate() As Date?
        Get
            Return m_ActionOpenDate
        End Get
        Set(value As Date?)
            m_ActionOpenDate = value
        End Set
    End Property

    Public Property ActionCloseDate() As Date?
        Get
            Return m_ActionCloseDate
        End Get
        Set(value As Date?)
            m_ActionCloseDate = value
        End Set
    End Property

    Public Property ActionPerformedBy() As String
        Get
            Return m_ActionPerformedBy
        End Get
        Set(value As String)
            m_ActionPerformedBy = value
        End Set
    End Property

    Public Property ActionCommentThreadId() As Integer?
        Get
            Return m_ActionCommentThreadId
        End Get
        Set(value As Integer?)
            m_ActionCommentThreadId = value
        End Set
    End Property

    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Built on first access and then cached, so a later change to ActionCommentThreadId does not
    ''' rebuild it. With no thread id, an empty ThreadedComments is created instead.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If (Me.ActionCommentThreadId.HasValue) Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = ActionCommentThreadId.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Public Sub New(ActionType As InvestigationActionType, ActionId As Integer, ActionStatus As String, ActionOpenDate As Date?, ActionCloseDate As Date?, ActionCommentThreadId As Integer?, ActionPerformedByID As Integer?)
        ' Only these two types set a name; any other type leaves ActionName as Nothing.
        Select Case ActionType
            Case InvestigationActionType.InventoryAudit
                Me.ActionName = "Inventory Audit"
            Case InvestigationActionType.ComplianceBuy
                Me.ActionName = "Compliance Buy"
        End Select
        m_ActionID = ActionId
        m_ActionStatus = ActionStatus
        m_ActionOpenDate = ActionOpenDate
        m_ActionCloseDate = ActionCloseDate
        m_ActionCommentThreadId = ActionCommentThreadId
        m_ActionType = ActionType
        ' For example, a close date with status "" or Nothing gives "Closed", while a given status
        ' such as "Open" is kept even when a close date exists.
        If (m_ActionCloseDate.HasValue AndAlso String.IsNullOrWhiteSpace(m_ActionStatus)) Then
            m_ActionStatus = "Closed"
        End If
        ' No id, or an id of zero or below, gives "Unassigned" without a user lookup; otherwise
        ' the name is the full name of the person on that user record.
        If ActionPerformedByID.HasValue AndAlso ActionPerformedByID.Value > 0 Then
            m_ActionPerformedBy = AppUser.GetUser(ActionPerformedByID.Value).Person.FullName
        Else
            m_ActionPerformedBy = "Unassigned"
        End If
    End Sub

End Class
