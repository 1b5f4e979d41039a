' Backs a file-upload popup with three commands: browse picks a file, upload checks that one was
' picked and signals the owner, and cancel closes the popup after an optional confirmation.
' SelectedPath is the state these steps share, and DefaultPath sets the folder the file dialog
' opens in. The upload itself is left to handlers of UploadButtonPressed; this class only
' validates the path, raises the event and hides the popup.
Imports System.Windows.Forms
Imports System.IO

Public Class UploadFilePopup
    Inherits ViewModelBase


    ''' <summary>
    ''' Raised once a path has been chosen, either from the upload command or from a Yes answer to
    ''' the cancel prompt.
    ''' </summary>
    Public Event UploadButtonPressed()
    Public Event CancelButtonPressed()

    Private m_SelectedPath As String
    Private m_DefaultPath As String
    Private m_ShowPopup As Boolean

    Public ReadOnly Property BrowseForFileCommand As System.Windows.Input.ICommand
        Get
            Dim aRelayCommand As New RelayCommand(New System.Action(Of Object)(AddressOf OnBrowseForFile))
            Return aRelayCommand
        End Get
    End Property

    Public ReadOnly Property UploadFileCommand As System.Windows.Input.ICommand
        Get
            Dim aRelayCommand As New RelayCommand(New System.Action(Of Object)(AddressOf OnUploadFile))
            Return aRelayCommand
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Dim aRelayCommand As New RelayCommand(New System.Action(Of Object)(AddressOf OnCancel))
            Return aRelayCommand
        End Get
    End Property

    Public Property SelectedPath As String
        Get
            Return m_SelectedPath
        End Get
        Set(ByVal value As String)
            m_SelectedPath = value
            RaisePropertyChanged("SelectedPath")
        End Set
    End Property

    Public Property DefaultPath As String
        Get
            Return m_DefaultPath
        End Get
        Set(ByVal value As String)
            m_DefaultPath = value
            RaisePropertyChanged("DefaultPath")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private Sub OnBrowseForFile(ByVal value As Object)
        'Sets the error summary visiblity to false to hide the error summary when loading the next field
        Me.IsValidationErrorSummaryVisible = False

        Dim dlgOpenFile As New OpenFileDialog()
        ' The dialog starts in DefaultPath; its result is not checked, only whether a file name
        ' ended up set.
        dlgOpenFile.InitialDirectory = m_DefaultPath

        Dim result As DialogResult = dlgOpenFile.ShowDialog()

        If Not String.IsNullOrEmpty(dlgOpenFile.FileName) Then
            Try
                ' Open the file to read from to check that the user has access
                dlgOpenFile.OpenFile().Close()
                ' Sets the field and raises the notification directly, then marks the page dirty
                ' so that cancelling will ask for confirmation.
                m_SelectedPath = dlgOpenFile.FileName
                RaisePropertyChanged("SelectedPath")
                PageIsDirty = True
            Catch ex As IOException
                ' Only the in-use case, matched on the exception text, is reported to the user;
                ' any other IOException is rethrown to the caller.
                If ex.Message.ToUpper.Contains("IS BEING USED BY ANOTHER PROCESS") Then
                    ' validation - File is being used by another process.
                    ShowMessageBox(StringTable.UploadFilePopup.ValidationErrorMessages.FileInUseException, "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                Else
                    Throw
                End If
            End Try
        End If
    End Sub

    Private Sub OnUploadFile(ByVal value As Object)
        ' Disables page content while the check runs as an asynchronous task; OnThreadedUploadFile
        ' turns it back on when it finishes.
        Me.IsPageLoading = True

        StartAsynchronousTasks(New System.Tuple(Of System.Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnThreadedUploadFile), value)})
    End Sub

    Private Sub OnThreadedUploadFile(ByVal Paramater As Object)
        ' An empty or Nothing path shows the required-field message and leaves the popup open.
        If String.IsNullOrEmpty(m_SelectedPath) Then
            ShowMessageBox(StringTable.UploadFilePopup.ValidationErrorMessages.RequiredField, "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
        Else
            RaiseEvent UploadButtonPressed()
            ShowPopup = False
        End If

        'Causes the page content to be enabled again
        Me.IsPageLoading = False
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' Confirmation is asked only when there are unsaved changes on an editable page; otherwise
        ' cancelling goes ahead as if No had been chosen.
        If Me.PageIsDirty AndAlso Not Me.PageIsReadOnly Then
            'Handles the Yes/No button presses by calling the OnCancelConfirmation method
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnCancelConfirmation), False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' No closes the popup without uploading. Yes runs the same path check and upload event as
        ' the upload command, called directly here. Cancel does nothing, so the popup stays open.
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnThreadedUploadFile(Nothing)
        End If
    End Sub

End Class
