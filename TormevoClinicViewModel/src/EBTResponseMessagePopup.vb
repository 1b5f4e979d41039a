' Popup that shows failed EBT responses one at a time, each with the request that produced it.
' Requests and responses are kept in two parallel lists, where the same index pairs a request with
' its response. The Add overloads fill both lists together and drop Nothing or successful
' responses. Setting Response selects the current entry, rebuilds RequestText from the paired
' request and raises notifications for the title and exception fields. The move commands step
' through the list by index, and the copy command puts debug text for every response on the
' clipboard. The label and tooltip properties pass strings through from StringTable.
Imports Tormevo.Utility.Components
Imports Tormevo.Utilities
Imports Tormevo.Utilities.Extensions
Imports Tormevo.Utilities.Services

Public Class EBTResponseMessagePopup : Inherits PopupBase

    ''' <summary>
    ''' Parallel to m_Responses: the request at index i belongs to the response at index i, and
    ''' GetRequest depends on this alignment.
    ''' </summary>
    Private m_Requests As ArrayList
    Private m_Responses As List(Of Model.EBTResponseMessage)
    Private m_Response As Model.EBTResponseMessage
    Private m_RequestText As String

    Public Sub New()
        MyBase.New()
        ControlWidth = "640"
        ControlHeight = "480"
        IsHelpButtonVisible = False
        m_Requests = New ArrayList
        m_Responses = New List(Of Model.EBTResponseMessage)
    End Sub

    Public Sub New(ByVal response As Model.EBTResponseMessage)
        Me.New
        ' Skips Add, so the response is kept even if it succeeded and no request is stored. This
        ' leaves the counts at 1 against 0, which makes IsRequestTextVisible False.
        m_Responses.Add(response)
        Me.Response() = m_Responses.FirstOrDefault
    End Sub

    Public Sub New(ByVal request As Object, ByVal response As Model.EBTResponseMessage)
        Me.New
        ' A Nothing or successful response is not added, so in that case Response stays Nothing.
        Me.Add(request, response, True)
    End Sub

    Public Sub New(ByVal requests As IList, ByVal responses As List(Of Model.EBTResponseMessage))
        Me.New
        Me.Add(requests, responses, True)
    End Sub

    'MainTitleArea
    Public Overrides Property PageTitle As String
        Get
            Dim title As String
            ' Example: with three responses where the second is current, IndexOf returns 1, so the
            ' title is formatted with 2 and 3.
            If m_Responses Is Nothing OrElse m_Responses.Count < 2 Then
                title = StringTable.EBTResponseMessagePopup.PageTitle
            Else
                Try
                    title = String.Format(StringTable.EBTResponseMessagePopup.PageTitleMultiple, m_Responses.IndexOf(m_Response) + 1, m_Responses.Count)
                Catch ex As Exception
                    ' If formatting fails, the position falls back to "?" while the total count is
                    ' still shown.
                    title = String.Format(StringTable.EBTResponseMessagePopup.PageTitleMultiple, "?", m_Responses.Count)
                End Try
            End If
            Return title
        End Get
        Set(ByVal value As String)
            MyBase.PageTitle = value
        End Set
    End Property

    Public ReadOnly Property RequestTextLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.RequestTextLabel
        End Get
    End Property

    Public ReadOnly Property RequestTextToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.RequestTextToolTip
        End Get
    End Property

    Public ReadOnly Property ActionNameLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ActionNameLabel
        End Get
    End Property

    Public ReadOnly Property ActionNameToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ActionNameToolTip
        End Get
    End Property

    Public ReadOnly Property ErrorCodeLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ErrorCodeLabel
        End Get
    End Property

    Public ReadOnly Property ErrorCodeToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ErrorCodeToolTip
        End Get
    End Property

    Public ReadOnly Property ErrorMessageLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ErrorMessageLabel
        End Get
    End Property

    Public ReadOnly Property ErrorMessageToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ErrorMessageToolTip
        End Get
    End Property

    Public ReadOnly Property ExceptionTypeNameLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ExceptionTypeNameLabel
        End Get
    End Property

    Public ReadOnly Property ExceptionTypeNameToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ExceptionTypeNameToolTip
        End Get
    End Property

    Public ReadOnly Property ExceptionMessageLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ExceptionMessageLabel
        End Get
    End Property

    Public ReadOnly Property ExceptionMessageToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ExceptionMessageToolTip
        End Get
    End Property

    Public ReadOnly Property ExceptionStackTraceLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ExceptionStackTraceLabel
        End Get
    End Property

    Public ReadOnly Property ExceptionStackTraceToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.ExceptionStackTraceToolTip
        End Get
    End Property

    Public ReadOnly Property MoveLeftButtonLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.MoveLeftButtonLabel
        End Get
    End Property

    Public ReadOnly Property MoveLeftToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.MoveLeftToolTip
        End Get
    End Property

    Public ReadOnly Property MoveRightButtonLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.MoveRightButtonLabel
        End Get
    End Property

    Public ReadOnly Property MoveRightToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.MoveRightToolTip
        End Get
    End Property

    Public ReadOnly Property CopyToClipboardButtonLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.CopyToClipboardButtonLabel
        End Get
    End Property

    Public ReadOnly Property CopyToClipboardToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.CopyToClipboardToolTip
        End Get
    End Property

    Public ReadOnly Property CancelButtonLabel() As String
        Get
            Return StringTable.EBTResponseMessagePopup.CancelButtonLabel
        End Get
    End Property

    Public ReadOnly Property CancelButtonToolTip() As String
        Get
            Return StringTable.EBTResponseMessagePopup.CancelButtonToolTip
        End Get
    End Property

    Public Property Response() As Model.EBTResponseMessage
        Get
            Return m_Response
        End Get
        Set(ByVal value As Model.EBTResponseMessage)
            ' Uses a reference comparison, so assigning the same instance again raises no
            ' notifications and does not rebuild RequestText.
            If Not (m_Response Is value) Then
                m_Response = value
                If value Is Nothing Then
                    RequestText = String.Empty
                Else
                    ' GetRequest finds the paired request by index and returns Nothing when there
                    ' is none; that result is passed to GetRequestString.
                    RequestText = value.GetRequestString(GetRequest(value))
                End If
                ' PageTitle is included because the title shows the current position, which
                ' changes with every move.
                RaisePropertyChanged("Response", "IsExceptionVisible", "PageTitle")
            End If
        End Set
    End Property

    Public ReadOnly Property IsExceptionVisible() As Boolean
        Get
            Return Model.EBTResponseMessage.IsException(m_Response)
        End Get
    End Property

    Public ReadOnly Property HasMultipleResponses As Boolean
        Get
            Return m_Responses IsNot Nothing AndAlso m_Responses.Count > 1
        End Get
    End Property

    Public Property RequestText() As String
        Get
            Return m_RequestText
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_RequestText, value) Then
                m_RequestText = value
                RaisePropertyChanged("RequestText", "IsRequestTextVisible")
            End If
        End Set
    End Property

    Public ReadOnly Property IsRequestTextVisible() As Boolean
        Get
            ' True only when every response has a request. The single-response constructor gives 1
            ' against 0, so it returns False.
            Return m_Responses.Count = m_Requests.Count
        End Get
    End Property

    Public ReadOnly Property CopyToClipboardCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCopyToClipboard)
        End Get
    End Property

    Public ReadOnly Property MoveLeftCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnMoveLeft, AddressOf CanMoveLeft)
        End Get
    End Property

    Public ReadOnly Property MoveRightCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnMoveRight, AddressOf CanMoveRight)
        End Get
    End Property

    Public Sub OnCopyToClipboard(ByVal value As Object)
        If m_Response IsNot Nothing Then
            Dim text As New Text.StringBuilder
            ' All responses are copied, not just the one shown, and each line includes its own
            ' paired request.
            For Each message As Model.EBTResponseMessage In m_Responses
                text.AppendLine(message.GetDebugString(GetRequest(message)))
            Next
            Windows.Clipboard.SetText(text.ToString)
        Else
            Windows.Clipboard.SetText(String.Empty)
        End If
    End Sub

    Public Function CanMoveLeft(ByVal value As Object) As Boolean
        ' False on the first entry, and also when the current response is not in the list, because
        ' IndexOf then returns -1.
        Return m_Response IsNot Nothing AndAlso m_Responses.IndexOf(m_Response) > 0
    End Function

    Public Sub OnMoveLeft(ByVal value As Object)
        Try
            ' Any exception, such as an index out of range, is ignored, so Response stays
            ' unchanged.
            Response = m_Responses(m_Responses.IndexOf(m_Response) - 1)
        Catch ex As Exception
        End Try
    End Sub

    Public Function CanMoveRight(ByVal value As Object) As Boolean
        ' False on the last entry, so a single response disables both move buttons.
        Return m_Response IsNot Nothing AndAlso m_Responses.IndexOf(m_Response) < m_Responses.Count - 1
    End Function

    Public Sub OnMoveRight(ByVal value As Object)
        Try
            Response = m_Responses(m_Responses.IndexOf(m_Response) + 1)
        Catch ex As Exception
        End Try
    End Sub

    Private Overloads Sub Add(ByVal req As Object, ByVal resp As Model.EBTResponseMessage, ByVal SetResponse As Boolean)
        ' Nothing and successful responses are skipped, and their requests are dropped with them
        ' so the two lists stay aligned.
        If resp IsNot Nothing AndAlso Not resp.IsSuccess Then
            m_Requests.Add(req)
            m_Responses.Add(resp)
            If SetResponse Then
                Response = m_Responses.FirstOrDefault
            End If
        End If
    End Sub

    Private Overloads Sub Add(ByVal reqs As IList, ByVal resps As List(Of Model.EBTResponseMessage), ByVal SetResponse As Boolean)
        ' Pairs items by position only up to the shorter list. Example: with three requests and
        ' two responses, i runs 0 to 1 and the third request is ignored.
        For i = 0 To Math.Min(reqs.Count, resps.Count) - 1
            Add(reqs(i), resps(i), False)
        Next
        ' Each item is added with False, so the first entry is selected only once, after the whole
        ' batch is in.
        If SetResponse Then
            Response = m_Responses.FirstOrDefault
        End If
    End Sub

    Private Function GetRequest(ByVal result As Model.EBTResponseMessage) As Object
        If result IsNot Nothing Then
            Dim i = m_Responses.IndexOf(result)
            ' And evaluates both sides. For a response missing from the list, i is -1 and the
            ' first test fails, so Nothing is returned.
            If 0 <= i And i < m_Requests.Count Then
                Return m_Requests(i)
            End If
        End If
        Return Nothing
    End Function

End Class
