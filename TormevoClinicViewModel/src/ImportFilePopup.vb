' View model for a popup that picks one file to import. Browsing opens a file dialog in
' DefaultPath, checks that the file can be opened, and records its path. Import requires a path,
' raises ImportButtonPressed for the host to read the file, then hides the popup. Cancel confirms
' when there are unsaved changes: Yes goes through the import path, and No clears errors, hides
' the popup and raises CancelButtonPressed.
Imports System.IO
Imports System.Windows.Input

Public Class ImportFilePopup
    Inherits ViewModelBase

    Private m_FiscalYear As Integer

    Sub New(ByVal FiscalYear As Integer)
        m_FiscalYear = FiscalYear

        ' Points the popup's help at the import-file topic.
        HelpLink = Help.Import_File

    End Sub

#Region " Commands "
    Public ReadOnly Property BrowseForFileCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBrowseForFile)
        End Get
    End Property
    Public ReadOnly Property ImportFileCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnImportFile)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Events"
    Public Event ImportButtonPressed()

    Public Event CancelButtonPressed()

#End Region

#Region " Private Variables "
    Private m_SelectedPath As String
    Private m_DefaultPath As String
    Private m_ShowPopup As Boolean

#End Region

#Region " Private Methods "

    Private Sub OnBrowseForFile(ByVal value As Object)

        IsValidationErrorSummaryVisible = False
        Dim dlg As New System.Windows.Forms.OpenFileDialog
        ' If DefaultPath is Nothing or empty, the dialog chooses its own starting folder.
        dlg.InitialDirectory = m_DefaultPath
        dlg.ShowDialog()

        ' FileName stays empty when the dialog is cancelled, so a cancel leaves the previous
        ' selection unchanged.
        If Not String.IsNullOrEmpty(dlg.FileName) Then
            Try
                ' Opening and disposing the stream at once tests that the file can be read now. An
                ' IOException whose message says the file is used by another process shows a
                ' message box and leaves SelectedPath unchanged; any other IOException propagates.
                dlg.OpenFile().Dispose()
                m_SelectedPath = dlg.FileName
                RaisePropertyChanged("SelectedPath")
                PageIsDirty = True
            Catch IOEx As IOException
                If IOEx.Message.ToUpper.Contains("IS BEING USED BY ANOTHER PROCESS") Then
                    ShowMessageBox(StringTable.UploadFilePopup.ValidationErrorMessages.FileInUseException, "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                Else
                    Throw
                End If
            End Try
        End If

    End Sub
    Private Sub OnImportFile(ByVal value As Object)
        ' Without a path the popup stays open after the message box, and the host is not told.
        If String.IsNullOrEmpty(m_SelectedPath) Then
            ShowMessageBox(StringTable.UploadFilePopup.ValidationErrorMessages.RequiredField, "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            Exit Sub
        End If

        RaiseEvent ImportButtonPressed()
        ShowPopup = False
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        If (e.Result = MessageBoxResult.No) Then
            ClearAllValidationErrors()
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf (e.Result = MessageBoxResult.Yes) Then
            ' Choosing Yes imports, which still needs a selected path; without one the message box
            ' appears and the popup stays open.
            OnImportFile(Nothing)
        End If

    End Sub
#End Region

#Region " Public Properties "

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property SelectedPath() As String
        Get
            Return m_SelectedPath
        End Get
        Set(ByVal value As String)
            m_SelectedPath = value
            RaisePropertyChanged("SelectedPath")
        End Set
    End Property

    Public Property DefaultPath() As String
        Get
            Return m_DefaultPath
        End Get
        Set(ByVal value As String)
            m_DefaultPath = value
            RaisePropertyChanged("DefaultPath")
        End Set
    End Property
#End Region

End Class
