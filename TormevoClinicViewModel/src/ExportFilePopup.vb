' View model for a popup that chooses where an export goes. Browsing picks a folder. Save opens a
' save dialog starting there, accepts only .txt or .csv names, creates the empty file, raises
' ExportButtonPressed so the host can write it, and hides the popup. Cancel asks for confirmation
' when there are unsaved changes: Yes runs the save path, and No clears errors, hides the popup
' and raises CancelButtonPressed. The host shows the popup through ShowPopup and reacts to the two
' events.
Imports System.IO
Imports System.Windows.Input

Public Class ExportFilePopup
    Inherits ViewModelBase

    Sub New()


    End Sub

#Region "Events"
    Public Event ExportButtonPressed()

    Public Event CancelButtonPressed()

#End Region

#Region " Commands "
    ''' <summary>
    ''' Each read builds a new RelayCommand; the command holds no state beyond the handler.
    ''' </summary>
    Public ReadOnly Property BrowseForFileCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBrowseForFile)
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Private Variables "
    Private m_SelectedPath As String
    Private m_DefaultPath As String
    Private m_ShowPopup As Boolean
    Private m_FileName As String
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Hides any earlier error summary, then stores the chosen folder and marks the page dirty so
    ''' Cancel will ask before closing.
    ''' </summary>
    Private Sub OnBrowseForFile(ByVal value As Object)
        IsValidationErrorSummaryVisible = False
        Dim dlg As New System.Windows.Forms.FolderBrowserDialog

        dlg.ShowDialog()

        If Not String.IsNullOrEmpty(dlg.SelectedPath) Then
            Try
                m_SelectedPath = dlg.SelectedPath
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

    Private Sub OnSave(ByVal value As Object)
        Dim tmpPath = SelectedPath
        Dim dlg As New System.Windows.Forms.SaveFileDialog
        With dlg
            .DefaultExt = "txt"
            ' GetFileName keeps only the last path segment of the current name as the
            ' proposed name.
            .FileName = System.IO.Path.GetFileName(m_FileName)
            .Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
            .FilterIndex = 1
            .OverwritePrompt = True
            .Title = "Create File"
            ' InitialDirectory is set only when a folder was browsed; otherwise the dialog picks
            ' its own starting folder.
            If (Not (String.IsNullOrEmpty(SelectedPath))) Then
                .InitialDirectory = SelectedPath
            End If

        End With

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                ' The check is case-sensitive, so report.TXT is rejected while report.csv is
                ' accepted, even though the dialog's filter only offers .txt.
                If dlg.FileName.EndsWith(".txt") OrElse dlg.FileName.EndsWith(".csv") Then
                    FileName = dlg.FileName
                    ClearAllValidationErrors()
                    Me.IsValidationErrorSummaryVisible = False
                    ' File.Create creates the file or truncates it to zero length; closing the
                    ' stream at once releases the handle so the export handler can open it.
                    File.Create(dlg.FileName).Close()
                Else
                    Me.AddValidationError("FileExtension", StringTable.VendorTIPReports.ValidationErrorMessages.FileExtension, MessageType.Erratum)
                    Me.IsValidationErrorSummaryVisible = True
                    ' Returning here skips ShowPopup = False, so the popup stays open with the
                    ' error summary; the Finally block still disposes the dialog.
                    Return
                End If
                RaiseEvent ExportButtonPressed()
            Catch ex As Exception
                Throw ex
            Finally
                dlg.Dispose()
                dlg = Nothing
            End Try
        Else
            ' A cancelled save dialog counts as cancelling the popup: CancelButtonPressed is
            ' raised and the popup is hidden.
            RaiseEvent CancelButtonPressed()
        End If
        ShowPopup = False
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ' The callback receives the user's choice; a Cancel result matches neither branch in
            ' OnCancelConfirmation, so the popup stays as it is.
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            ' With nothing to lose, this behaves as if No had been chosen.
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        If (e.Result = MessageBoxResult.No) Then
            ClearAllValidationErrors()
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf (e.Result = MessageBoxResult.Yes) Then
            OnSave(Nothing)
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

    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
            RaisePropertyChanged("FileName")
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
