''' <summary>
''' Popup that closes an inventory audit; PopupClosed passes where to go next.
''' </summary>
Public Class InventoryAuditClosePopup
    Inherits ViewModelBase

    Public Event PopupClosed(ByVal navigateTo As Object)

    ''' <summary>
    ''' Closes the audit; the popup starts from the audit's completion date, assessment and comment thread.
    ''' </summary>
    Public Sub New(InventoryAudit As InventoryAuditVM)
        Me.InventoryAudit = InventoryAudit
        CompletedDate = If(InventoryAudit.CompletedDate, Model.TormevoDate.Today)
        SelectedInventoryAuditAssessment = InventoryAudit.SelectedInventoryAuditAssessment
        CommentThreadID = InventoryAudit.CommentThreadID
    End Sub

    ''' <summary>The audit being closed.</summary>
    Public ReadOnly Property InventoryAudit As InventoryAuditVM

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
        Public Property CompletedDate As Date

        Public Property SelectedInventoryAuditAssessment As Object

        Public Property CommentThreadID As Integer

        Public Property SelectedReportDocument As Object
End Class
