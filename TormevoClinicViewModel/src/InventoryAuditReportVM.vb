''' <summary>
''' Wraps a model report. Every property writes the wrapped object directly, so edits land on
''' the model at once; all but CreatedBy, which caches its first read, also read it directly.
''' </summary>
Public Class InventoryAuditReportVM
    Inherits ViewModelBase


    ''' <summary>
    ''' Starting with a fresh model means every getter has an object to read, which the other
    ''' constructor relies on its caller to supply.
    ''' </summary>
    Public Sub New()
        m_InventoryAuditReport = New Tormevo.Model.InventoryAuditReport()
    End Sub

    Public Sub New(ByVal inventoryAuditReport As Tormevo.Model.InventoryAuditReport)
        m_InventoryAuditReport = inventoryAuditReport
    End Sub

    Private m_InventoryAuditReport As Tormevo.Model.InventoryAuditReport

    Public Property ID As Integer
        Get
            Return m_InventoryAuditReport.ID
        End Get
        Set(value As Integer)
            ' Equal values return early, so a set that changes nothing raises no PropertyChanged;
            ' the other model-backed setters follow the same pattern.
            If Object.Equals(m_InventoryAuditReport.ID, value) Then Return
            m_InventoryAuditReport.ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Property InventoryAuditID As Integer
        Get
            Return m_InventoryAuditReport.InventoryAuditID
        End Get
        Set(value As Integer)
            If Object.Equals(m_InventoryAuditReport.InventoryAuditID, value) Then Return
            m_InventoryAuditReport.InventoryAuditID = value
            RaisePropertyChanged("InventoryAuditID")
        End Set
    End Property

    Public Property ReportName As String
        Get
            Return m_InventoryAuditReport.ReportName
        End Get
        Set(value As String)
            If Object.Equals(m_InventoryAuditReport.ReportName, value) Then Return
            m_InventoryAuditReport.ReportName = value
            RaisePropertyChanged("ReportName")
        End Set
    End Property

    Public Property ReportPath As String
        Get
            Return m_InventoryAuditReport.ReportPath
        End Get
        Set(value As String)
            If Object.Equals(m_InventoryAuditReport.ReportPath, value) Then Return
            m_InventoryAuditReport.ReportPath = value
            RaisePropertyChanged("ReportPath")
        End Set
    End Property

    Public Property CreatedDate As DateTime
        Get
            Return m_InventoryAuditReport.CreatedDate
        End Get
        Set(value As DateTime)
            If Object.Equals(m_InventoryAuditReport.CreatedDate, value) Then Return
            m_InventoryAuditReport.CreatedDate = value
            RaisePropertyChanged("CreatedDate")
        End Set
    End Property

    Private m_CreatedBy As String
    Public Property CreatedBy As String
        Get
            ' Nothing serves as the "not loaded" marker, so a model value of Nothing is read again
            ' on every get, while an empty string is kept once stored.
            If m_CreatedBy Is Nothing Then
                Try
                    m_CreatedBy = m_InventoryAuditReport.CreatedBy
                Catch
                    m_CreatedBy = String.Empty
                End Try
            End If
            Return m_CreatedBy
        End Get
        Set(value As String)
            ' The check compares against the cache rather than the model, so before the first get
            ' a set of Nothing returns here without writing to the model.
            If Object.Equals(m_CreatedBy, value) Then Return
            m_InventoryAuditReport.CreatedBy = value
            ' Clearing the cache makes the next get re-read the model, so it shows whatever the
            ' model now holds rather than the raw value passed in.
            m_CreatedBy = Nothing
            RaisePropertyChanged("CreatedBy")
        End Set
    End Property

    Public Property CommentThreadID As Integer?
        Get
            Return m_InventoryAuditReport.CommentThreadID
        End Get
        Set(value As Integer?)
            If Object.Equals(m_InventoryAuditReport.CommentThreadID, value) Then Return
            m_InventoryAuditReport.CommentThreadID = value
            ' Dropping the cached comments view model makes the next read rebuild it for the new
            ' thread ID, and both property names are passed so both bindings are refreshed.
            m_ThreadedCommentsVM = Nothing
            RaisePropertyChanged("CommentThreadID", "ThreadedCommentsVM")
        End Set
    End Property


    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' Built lazily and then cached; for example, a CommentThreadID of 7 wraps a
                ' CommentThread whose ID is 7.
                If CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Tormevo.Model.CommentThread() With {
                                                                                                            .ID = CommentThreadID.Value
                                                                                                            })
                Else
                    ' Without a thread ID, a blank CommentThread is wrapped, and the same instance
                    ' is returned until CommentThreadID changes.
                    m_ThreadedCommentsVM = New ThreadedComments(New Tormevo.Model.CommentThread)
                End If

            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property

End Class
