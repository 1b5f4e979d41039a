Imports System.Net
Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' Shared helpers that show message boxes through the current view model and show Windows Forms
''' file dialogs. The class is not inheritable and all members are Shared.
''' </summary>
Public NotInheritable Class MessageBoxHelper

  ''' <summary>
  ''' Serializes Show across threads, so only one box at a time writes the shared Result and
  ''' Completed fields.
  ''' </summary>
  Private Shared LockObject As Object = New Object()

#Region "Show MessageBox"

  ''' <summary>
  ''' The result of displaying the message box.
  ''' </summary>
  Private Shared Result As MessageBoxResult

  ''' <summary>
  ''' A value indicating whether or not the immediate business of the message box has completed.
  ''' </summary>
  Private Shared Completed As Boolean

  ''' <summary>
  ''' The event callback when a message box button has been pressed.
  ''' </summary>
  Private Shared Sub ButtonPressedCallBack(ByVal e As MessageBoxButtonPressedEventArgs)
    ' Result is set before Completed, so the wait loop in Show sees the answer once it stops
    ' looping.
    Result = e.Result
    Completed = True
  End Sub


  ''' <summary>
  ''' Shows a message box with the specified parameters.
  ''' </summary>
  ''' <param name="messageText">The text to display in the message box.</param>
  ''' <param name="messageTitle">The title bar caption to display in the message box.</param>
  ''' <param name="messageButtons">A value that specifies the System.Windows.MessageBoxButton button to
  ''' display in the message box.</param>
  ''' <returns>A value that specifies which message box button is clicked by the user.</returns>
  Public Shared Function Ask(ByVal messageText As String, Optional ByVal messageTitle As String = Nothing, Optional ByVal messageButtons As MessageBoxButton = MessageBoxButton.OkCancel) As MessageBoxResult
    ' Ask uses the question icon and defaults to OK and Cancel. Err, Inform and Warn default to
    ' a single OK button.
    Return Show(messageText, messageTitle, messageButtons, MessageBoxImage.Question)
  End Function


  ''' <summary>
  ''' Shows a message box with the specified parameters.
  ''' </summary>
  ''' <param name="messageText">The text to display in the message box.</param>
  ''' <param name="messageTitle">The title bar caption to display in the message box.</param>
  ''' <param name="messageButtons">A value that specifies the System.Windows.MessageBoxButton button to
  ''' display in the message box.</param>
  ''' <returns>A value that specifies which message box button is clicked by the user.</returns>
  Public Shared Function Err(ByVal messageText As String, Optional ByVal messageTitle As String = Nothing, Optional ByVal messageButtons As MessageBoxButton = MessageBoxButton.OK) As MessageBoxResult
    Return Show(messageText, messageTitle, messageButtons, MessageBoxImage.Error)
  End Function


  ''' <summary>
  ''' Shows a message box with the specified parameters.
  ''' </summary>
  ''' <param name="messageText">The text to display in the message box.</param>
  ''' <param name="messageTitle">The title bar caption to display in the message box.</param>
  ''' <param name="messageButtons">A value that specifies the System.Windows.MessageBoxButton button to
  ''' display in the message box.</param>
  ''' <returns>A value that specifies which message box button is clicked by the user.</returns>
  Public Shared Function Inform(ByVal messageText As String, Optional ByVal messageTitle As String = Nothing, Optional ByVal messageButtons As MessageBoxButton = MessageBoxButton.OK) As MessageBoxResult
    Return Show(messageText, messageTitle, messageButtons, MessageBoxImage.Information)
  End Function


  ''' <summary>
  ''' Shows a message box with the specified parameters.
  ''' </summary>
  ''' <param name="messageText">The text to display in the message box.</param>
  ''' <param name="messageTitle">The title bar caption to display in the message box.</param>
  ''' <param name="messageButtons">A value that specifies the System.Windows.MessageBoxButton button to
  ''' display in the message box.</param>
  ''' <returns>A value that specifies which message box button is clicked by the user.</returns>
  Public Shared Function Warn(ByVal messageText As String, Optional ByVal messageTitle As String = Nothing, Optional ByVal messageButtons As MessageBoxButton = MessageBoxButton.OK) As MessageBoxResult
    Return Show(messageText, messageTitle, messageButtons, MessageBoxImage.Exclamation)
  End Function


  ''' <summary>
  ''' Shows a message box with the specified parameters.
  ''' </summary>
  ''' <param name="messageText">The text to display in the message box.</param>
  ''' <param name="messageTitle">The title bar caption to display in the message box.</param>
  ''' <param name="messageButtons">A value that specifies the System.Windows.MessageBoxButton button to
  ''' display in the message box.</param>
  ''' <param name="messageIcon">A value that specifies the System.Windows.MessageBoxImage icon to display
  ''' in the message box.</param>
  ''' <returns>A value that specifies which message box button is clicked by the user.</returns>
  Public Shared Function Show(ByVal messageText As String, Optional ByVal messageTitle As String = Nothing, Optional ByVal messageButtons As MessageBoxButton = MessageBoxButton.OK, Optional ByVal messageIcon As MessageBoxImage = MessageBoxImage.None) As MessageBoxResult

    SyncLock LockObject

      ' Reset first so that, with no current view model, no box is shown and the caller gets
      ' None.
      Result = MessageBoxResult.None
      Dim vm As ViewModelBase = NavigationManager.CurrentViewModel
      If (vm IsNot Nothing) Then
        Completed = False
        vm.ShowMessageBox(messageText, messageTitle, messageButtons, messageIcon, AddressOf ButtonPressedCallBack, True)
        ' Polls every 10 ms until the button callback fires. DoEvents lets the UI draw the box
        ' and deliver the click while this thread waits.
        While (Not Completed)
          System.Windows.Forms.Application.DoEvents() 'This is a dirty fix to prevent code already in process in the CurrentViewModel from 'hanging'
          Threading.Thread.Sleep(10)
        End While
      End If

      ' The lock is held until this return, so a second caller on another thread waits until
      ' this box is answered.
      Return Result

    End SyncLock

  End Function


  ''' <summary>
  ''' The three results let the caller tell save, discard and stay-on-page apart.
  ''' </summary>
  Public Shared Function AskToSaveChanges() As MessageBoxResult
    Dim messageTitle As String = StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayMessageTitle
    Dim messageText As String = StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayMessage

    Return Ask(messageText, messageTitle, MessageBoxButton.YesNoCancel)
  End Function


  Public Shared Function AskToSaveChangesBeforePopup() As Boolean
    Dim messageTitle As String = StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayMessageTitle
    Dim messageText As String = StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayToPopupMessage

    ' True only for Yes. Any other result counts as No.
    Return (Ask(messageText, messageTitle, MessageBoxButton.YesNo) = MessageBoxResult.Yes)
  End Function


  Public Shared Function AskToSaveWithWarnings() As Boolean
    Dim messageTitle As String = StringTable.GeneralWarningMessageWithSaveAndCancelTitle
    Dim messageText As String = StringTable.GeneralWarningMessageWithSaveAndCancel

    ' True only for OK. Cancel or any other result gives False.
    Return (Ask(messageText, messageTitle, MessageBoxButton.OkCancel) = MessageBoxResult.Ok)
  End Function

#End Region

#Region "ShowFileDialog"

  ''' <summary>
  ''' Returns the chosen path, or Nothing when the dialog is not confirmed. The save dialog allows
  ''' names that do not exist yet and asks nothing about creating the file.
  ''' </summary>
  Public Shared Function ShowSaveFileDialog(Optional ByVal messageTitle As String = Nothing, _
                                            Optional ByVal DefaultExtension As String = Nothing, _
                                            Optional ByVal Filter As String = Nothing, _
                                            Optional ByVal FileName As String = Nothing, _
                                            Optional ByVal InitialDirectory As String = Nothing, _
                                            Optional ByVal FilterIndex As Integer? = Nothing) As String
    Using frm As New System.Windows.Forms.SaveFileDialog
      frm.AddExtension = True
      frm.CheckPathExists = True
      frm.CheckFileExists = False
      frm.CreatePrompt = False
      frm.SupportMultiDottedExtensions = True
      frm.ValidateNames = True

      Return GetFileNameFromOS(frm, messageTitle, DefaultExtension, Filter, FileName, InitialDirectory, FilterIndex)
    End Using
  End Function

  ''' <summary>
  ''' The open dialog only accepts a file that already exists.
  ''' </summary>
  Public Shared Function ShowOpenFileDialog(Optional ByVal messageTitle As String = Nothing, _
                                            Optional ByVal DefaultExtension As String = Nothing, _
                                            Optional ByVal Filter As String = Nothing, _
                                            Optional ByVal FileName As String = Nothing, _
                                            Optional ByVal InitialDirectory As String = Nothing, _
                                            Optional ByVal FilterIndex As Integer? = Nothing) As String
    Using frm As New System.Windows.Forms.OpenFileDialog
      frm.AddExtension = True
      frm.CheckPathExists = True
      frm.CheckFileExists = True
      frm.SupportMultiDottedExtensions = True

      Return GetFileNameFromOS(frm, messageTitle, DefaultExtension, Filter, FileName, InitialDirectory, FilterIndex)
    End Using
  End Function

  Private Shared Function GetFileNameFromOS(ByVal frm As System.Windows.Forms.FileDialog, _
                                            Optional ByVal messageTitle As String = Nothing, _
                                            Optional ByVal DefaultExtension As String = Nothing, _
                                            Optional ByVal Filter As String = Nothing, _
                                            Optional ByVal FileName As String = Nothing, _
                                            Optional ByVal InitialDirectory As String = Nothing, _
                                            Optional ByVal FilterIndex As Integer? = Nothing) As String
    ' A blank title keeps the dialog's default caption.
    If Not String.IsNullOrWhiteSpace(messageTitle) Then
      frm.Title = messageTitle
    End If

    If Not String.IsNullOrWhiteSpace(Filter) Then
      frm.Filter = Filter
    Else
      ' With no filter given, every file is listed.
      frm.Filter = "All files (*.*)|*.*"
    End If

    ' DefaultExt is applied only together with a caller's filter. With the all-files fallback, a
    ' default extension is ignored.
    If Not String.IsNullOrWhiteSpace(Filter) AndAlso Not String.IsNullOrWhiteSpace(DefaultExtension) Then
      frm.DefaultExt = DefaultExtension
    End If

    ' FileDialog.FilterIndex counts from 1, so 1 selects the first filter pair.
    If FilterIndex.HasValue Then
      frm.FilterIndex = FilterIndex.Value
    End If

    Try
      ' A bad folder or file path must not stop the dialog. Any exception leaves the dialog's
      ' own starting folder.
      If Not String.IsNullOrWhiteSpace(InitialDirectory) Then
        frm.InitialDirectory = InitialDirectory
      ElseIf Not String.IsNullOrWhiteSpace(Path.GetDirectoryName(FileName)) Then
        frm.InitialDirectory = Path.GetDirectoryName(FileName)
      End If
    Catch
    End Try

    Try
      ' Same rule for the file name: on failure the name box starts empty.
      frm.FileName = FileName
    Catch
    End Try

    If (frm.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
      Return frm.FileName
    End If

    Return Nothing
  End Function

#End Region

#Region "Search"

  ''' <summary>
  ''' Turns known search failures into one validation error keyed "SearchException" and opens the
  ''' error summary. With no current view model, nothing is shown and nothing is rethrown.
  ''' </summary>
  Public Shared Sub HandleSearchException(ByVal ex As Exception)
    Dim vm As ViewModelBase = NavigationManager.CurrentViewModel
    If (vm IsNot Nothing) Then
      If TypeOf ex Is OutOfMemoryException Then
        vm.AddValidationError("SearchException", StringTable.SearchException.SearchOutOfMemory, MessageType.Erratum)
        vm.ShowValidationErrorSummaryPopup = True
      ElseIf TypeOf ex Is TimeoutException Then
        vm.AddValidationError("SearchException", StringTable.SearchException.SearchTimeout, MessageType.Erratum)
        vm.ShowValidationErrorSummaryPopup = True
      ElseIf TypeOf ex Is IOException OrElse TypeOf ex Is WebException Then
        vm.AddValidationError("SearchException", StringTable.SearchException.SearchLostConnection, MessageType.Erratum)
        vm.ShowValidationErrorSummaryPopup = True
      ElseIf TypeOf ex Is SqlException Then
        Dim sqlEx As SqlException = CType(ex, SqlException)
        ' SQL timeouts are found by message text, matched case-insensitively. Every other
        ' SqlException is shown as a lost connection.
        If sqlEx.Message.ToUpper().Contains("TIMEOUT") Then
          vm.AddValidationError("SearchException", StringTable.SearchException.SearchTimeout, MessageType.Erratum)
          vm.ShowValidationErrorSummaryPopup = True
        Else
          vm.AddValidationError("SearchException", StringTable.SearchException.SearchLostConnection, MessageType.Erratum)
          vm.ShowValidationErrorSummaryPopup = True
        End If
      Else
        ' Exception types not listed above go back to the caller.
        Throw ex
      End If
    End If
  End Sub

#End Region

End Class
