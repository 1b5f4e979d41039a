' Shows the EBT activity log for the current family, or for the current individual when that
' individual is a foster child, and lets a user reprocess a failed entry. LoadActivityHistoryList
' reads the model records, sorts them newest first and wraps each one in an
' EBTActivityHistoryListHelperVM row that carries its display text, tooltip and enable flags. The
' image command reprocesses the selected row and updates that row in place. On success it reloads
' the list and keeps the same row selected by ID. The cancel command hides the popup, which raises
' PopupClosed.
Imports Tormevo.Model
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Public Class EBTActivityHistory
    Inherits ViewModelBase
    Public Event PopupClosed()

    ''' <summary>
    ''' Backing list for EBTActivityHistoryList; the getter creates an empty list on first read, so
    ''' callers never see Nothing.
    ''' </summary>
    Private m_EBTActivityHistoryList As List(Of EBTActivityHistoryListHelperVM)
    Private m_Family As Family

#Region " Constructors "
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
        Me.HelpLink = Help.EBT_Activity_History
    End Sub

    Sub New(Family As Family)
        Me.HelpLink = Help.EBT_Activity_History
        m_Family = Family

        LoadActivityHistoryList()

    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the rows from the model; it runs from the constructor and again after a successful
    ''' reprocess, so it restores the current selection where it can.
    ''' </summary>
    Private Sub LoadActivityHistoryList()
        Dim activitiesList As List(Of Model.EBTActivityHistory)
        Dim curind As Individual = ParticipantServicesNavigationManager.Current.CurrentIndividual
        ' A foster child's history is fetched by individual ID; anyone else, or no current
        ' individual at all, falls back to the whole family's history by m_Family.ID.
        If curind IsNot Nothing AndAlso curind.IsFosterChild Then
            activitiesList = Model.EBTActivityHistory.GetFosterChildEBTActivityHistory(curind.ID)
        Else
            activitiesList = Model.EBTActivityHistory.GetAllEBTActivityHistory(m_Family.ID)
        End If


        ' The records are grouped by message type and flattened again, then ordered by DateTime
        ' descending across the whole sequence, so the newest entry comes first; the stable sort
        ' keeps entries with equal timestamps in their grouped order.
        Dim failureList = From i In activitiesList
                          Group By i.messageTypeID Into g = Group
                          From i In g
                          Order By i.DateTime Descending
                          Select i
        activitiesList = failureList.ToList()

        Dim l As New List(Of EBTActivityHistoryListHelperVM)
        For Each activity In activitiesList

            Dim historyItem As New EBTActivityHistoryListHelperVM
            ' Each row copies the clinic-wide EBT flag, which IsEnabled combines with the message
            ' type; a Nothing flag counts as disabled.
            historyItem.IsEBTEnabled = Model.Clinic.Current.IsEBTEnabled.HasValue AndAlso Model.Clinic.Current.IsEBTEnabled.Value
            historyItem.ID = activity.FailureLogID
            historyItem.DateTime = activity.DateTime
            historyItem.MessageTypeID = activity.messageTypeID
            historyItem.Result = activity.Result
            historyItem.ToolTipMessage = activity.ErrorCode
            ' A row that succeeded but still carries an error code was retried, so the tooltip
            ' keeps the first error; for example, Result True with code "X" reads "Successful
            ' after reattempt, original error was: X".
            If historyItem.Result And historyItem.ToolTipMessage IsNot Nothing Then
                historyItem.ToolTipMessage = $"Successful after reattempt, original error was: {historyItem.ToolTipMessage}"
            End If
            l.Add(historyItem)
            EBTActivityHistoryList.Add(historyItem)

        Next

        ' The old selection's ID is captured before the list is swapped, because the new list
        ' holds new row objects and can only be matched by ID; 0 stands for no selection.
        Dim selectedId = If(SelectedEBTActivity Is Nothing, 0, SelectedEBTActivity.ID)

        EBTActivityHistoryList = l
        ' With no prior selection the first (newest) row is chosen; otherwise the row with the
        ' same ID is chosen, or Nothing if it is gone. An empty list gives Nothing either way.
        If selectedId = 0 Then
            SelectedEBTActivity = EBTActivityHistoryList.FirstOrDefault
        Else
            SelectedEBTActivity = EBTActivityHistoryList.FirstOrDefault(Function(h) h.ID = selectedId)
        End If

    End Sub

    Public Property EBTActivityHistoryList() As List(Of EBTActivityHistoryListHelperVM)
        Get
            If m_EBTActivityHistoryList Is Nothing Then
                m_EBTActivityHistoryList = New List(Of EBTActivityHistoryListHelperVM)
            End If
            Return m_EBTActivityHistoryList
        End Get

        Set(ByVal value As List(Of EBTActivityHistoryListHelperVM))
            If m_EBTActivityHistoryList Is value Then Return
            m_EBTActivityHistoryList = value
            RaisePropertyChanged(NameOf(EBTActivityHistoryList))
        End Set
    End Property

    Public Property SelectedEBTActivity As EBTActivityHistoryListHelperVM

    Private m_ShowPopUp As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopUp
        End Get
        Set(ByVal value As Boolean)
            ' Every assignment of False raises PopupClosed, even when the popup was already
            ' closed, and does so before the ShowPopup change notification.
            m_ShowPopUp = value
            If value = False Then
                RaiseEvent PopupClosed()
            End If
            RaisePropertyChanged(NameOf(ShowPopup))
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new RelayCommand bound to ImageClicked; the command parameter is
    ''' ignored.
    ''' </summary>
    Public ReadOnly Property OnImageClicked As ICommand
        Get

            Dim delegateCommand As Action(Of Object) = AddressOf ImageClicked
            Return New RelayCommand(delegateCommand)
        End Get
    End Property

    ''' <summary>
    ''' Reprocesses the selected failure and maps the reply: Nothing means the call could not
    ''' communicate, "0000" means success, and any other code becomes a readable name in the
    ''' tooltip. Does nothing when no row is selected.
    ''' </summary>
    Private Sub ImageClicked(ByVal e As Object)

        If SelectedEBTActivity IsNot Nothing Then
            Dim result = Model.EBTActivityHistory.ReprocessEBTFailures(SelectedEBTActivity.ID, SelectedEBTActivity.MessageTypeID)
            ' The timestamp is set before the outcome is known, so failed attempts also show the
            ' retry time.
            SelectedEBTActivity.DateTime = TormevoDateTime.Now
            If result Is Nothing Then
                ' Display a generic connection failure message
                SelectedEBTActivity.ToolTipMessage = "Failure in Communication"
                SelectedEBTActivity.Result = False
            Else
                ' On success the tooltip is cleared and the list is reloaded; the reload replaces
                ' the row objects and restores the selection by ID.
                If result.Equals("0000") Then
                    SelectedEBTActivity.ToolTipMessage = String.Empty
                    SelectedEBTActivity.Result = True
                    LoadActivityHistoryList()
                Else
                    Dim errorMessage As String = Model.Lookup.EBTErrorCode.GetErrorCodeName(result)
                    SelectedEBTActivity.ToolTipMessage = errorMessage
                    SelectedEBTActivity.Result = False
                End If
            End If
        End If
    End Sub

    Private Sub OnCancel(param As Object)
        ShowPopup = False
    End Sub

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get

            Dim delegateCommand As Action(Of Object) = AddressOf OnCancel
            Return New RelayCommand(delegateCommand)
        End Get
    End Property

End Class

Public Class EBTActivityHistoryListHelperVM
    Inherits ViewModelBase

    Public Sub New()
    End Sub

#Region "Member Variables"
    Private m_MessageTypeID As Integer
    Private m_ToolTipMessage As String
#End Region


    Public Property ID As Integer

    Private m_DateTime As DateTime
    Public Property DateTime As DateTime
        Get
            Return m_DateTime
        End Get
        Set(value As DateTime)
            m_DateTime = value
            RaisePropertyChanged(NameOf(DateTime))
        End Set
    End Property

    Public Property MessageTypeID As Integer
        Get
            Return m_MessageTypeID
        End Get
        Set(ByVal value As Integer)
            m_MessageTypeID = value
            RaisePropertyChanged(NameOf(MessageTypeID), NameOf(MessageType))
        End Set
    End Property

    Private m_Result As Boolean
    Public Property Result As Boolean
        Get
            Return m_Result
        End Get
        Set(value As Boolean)
            m_Result = value
            RaisePropertyChanged(NameOf(Result), NameOf(IsImageVisible))
        End Set
    End Property

    Public Property ToolTipMessage As String
        Get
            Return m_ToolTipMessage
        End Get
        Set(ByVal value As String)
            m_ToolTipMessage = value
            RaisePropertyChanged(NameOf(ToolTipMessage))
        End Set
    End Property

    ''' <summary>
    ''' The reprocess image is shown only for rows whose Result is False.
    ''' </summary>
    Public ReadOnly Property IsImageVisible As Boolean
        Get
            If Result Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only when EBT is enabled and the message type is 1, 2, 3, 5, 6 or 9; for example, type
    ''' 7 ("Issue Benefits") gives False even with EBT enabled.
    ''' </summary>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return IsEBTEnabled AndAlso (Not (MessageTypeID <> 1 AndAlso MessageTypeID <> 3 AndAlso MessageTypeID <> 2 AndAlso MessageTypeID <> 5 AndAlso MessageTypeID <> 6) OrElse MessageTypeID = 9)
        End Get
    End Property

    Public Property IsEBTEnabled As Boolean

#Region " MessageType name "
    ''' <summary>
    ''' Maps the numeric message type to its display name; IDs outside 1 to 17 yield Nothing.
    ''' </summary>
    Public ReadOnly Property MessageType As String
        Get
            Select Case MessageTypeID
                Case 1
                    Return "Create EBA"
                Case 9
                    Return "Update EBA"
                Case 2
                    Return "Issue EBT card"
                Case 3
                    Return "Deactivate EBT Card"
                Case 5
                    Return "Replace EBT Card"
                Case 6
                    Return "Unlock PIN"
                Case 7
                    Return "Issue Benefits"
                Case 4
                    Return "Void Entire FI"
                Case 8
                    Return "Void Remaining Benefits"
                Case 10
                    Return "Exchange Benefits"
                Case 11
                    Return "Create FM EBA"
                Case 16
                    Return "Update FM EBA"
                Case 12
                    Return "Issue FM EBT card"
                Case 13
                    Return "Deactivate FM EBT Card"
                Case 15
                    Return "Replace FM EBT Card"
                Case 14
                    Return "Void FM FI"
                Case 17
                    Return "Issue FM Benefits"
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property
#End Region

End Class
