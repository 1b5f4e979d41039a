' Shows a list of scanned documents for viewing, deleting and exporting. Each ScannedDocument is
' wrapped in a ScannedDocumentVM, and the list is sorted newest first. Selecting a document that
' has a server path fetches it through the file service and records its local path. Those local
' copies are removed from isolated storage when the popup closes. A delete only removes the item
' from the bound collection and marks the page dirty. The caller's model list is pruned only on
' save, and save and cancel end by raising SaveButtonPressed or CancelButtonPressed for the host.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IO.IsolatedStorage
Imports System.Linq
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Model

''' <summary>
''' View model class for Scanned Document List object
''' </summary>
Public Class ScannedDocumentListVM
  Inherits ViewModelBase

#Region " Fields "

  ''' <summary>
  ''' Starts True so the list shows until a delete empties it or the hide command runs; a declined
  ''' delete sets it back to True.
  ''' </summary>
  Private m_HasDocuments As Boolean = True
  ''' <summary>
  ''' Holds the caller's own list reference, so removals made on save show up in the caller's list.
  ''' </summary>
  Private m_ScannedDocumentList As IList(Of ScannedDocument)
  ''' <summary>
  ''' One VM per model entry, built on load; on save it is compared with the bound collection to
  ''' find which documents were deleted.
  ''' </summary>
  Private m_ScannedDocumentVMList As IList(Of ScannedDocumentVM)
  ''' <summary>
  ''' Deletes act only on this collection until save, so its count falling below the VM list's count
  ''' signals pending deletions.
  ''' </summary>
  Private m_ScannedDocumentObservableCollection As ObservableCollection(Of ScannedDocumentVM)
  Private m_SelectedScannedDocument As ScannedDocumentVM
  ''' <summary>
  ''' Kept between OnDelete and the prompt callback, because the Yes/No answer arrives in a separate
  ''' method.
  ''' </summary>
  Private m_ScannedDocumentToDelete As ScannedDocumentVM
  ''' <summary>
  ''' Local paths fetched while the popup was open, without duplicates; emptied after a successful
  ''' cleanup.
  ''' </summary>
  Private m_DownloadedFiles As New List(Of String)
  Private m_ShowPopup As Boolean

#End Region

#Region " Events "
  Public Event SaveButtonPressed()
  Public Event CancelButtonPressed()

#End Region


#Region " Properties "

  ''' <summary>
  ''' Determines whether the document list should be visible or not
  ''' </summary>
  Public Property HasDocuments As Boolean
    Get
      Return m_HasDocuments
    End Get
    Set(value As Boolean)
      m_HasDocuments = value
      RaisePropertyChanged("HasDocuments")
    End Set
  End Property


  Public ReadOnly Property ScannedDocumentList As IList(Of ScannedDocument)
    Get
      Return m_ScannedDocumentList
    End Get
  End Property

  Public Property ScannedDocumentObservableCollection As ObservableCollection(Of ScannedDocumentVM)
    Get
      Return m_ScannedDocumentObservableCollection
    End Get
    Private Set(value As ObservableCollection(Of ScannedDocumentVM))
      m_ScannedDocumentObservableCollection = value
      RaisePropertyChanged("ScannedDocumentObservableCollection")
    End Set
  End Property

  Public Property SelectedScannedDocument As ScannedDocumentVM
    Get
      Return m_SelectedScannedDocument
    End Get
    Set(value As ScannedDocumentVM)
      m_SelectedScannedDocument = value
      ' Only a selected document with a server path triggers a download; setting Nothing just
      ' raises the notifications.
      If Not m_SelectedScannedDocument Is Nothing AndAlso Not String.IsNullOrEmpty(m_SelectedScannedDocument.ServerFilePath) Then
        DownloadFileFromServer()
      End If
      RaisePropertyChanged("SelectedScannedDocument", "IsPDF", "IsJPG")
    End Set
  End Property

  Public Property ShowPopup As Boolean
    Get
      Return m_ShowPopup
    End Get
    Set(value As Boolean)
      ' Cleanup runs only on a True to False change. OnSave and OnSavePromptClosed both set False,
      ' but files are deleted just once.
      Dim cleanupFiles As Boolean = m_ShowPopup AndAlso Not value
      m_ShowPopup = value
      If cleanupFiles Then
        RemoveFilesFromIsolatedStorage()
      End If
      RaisePropertyChanged("ShowPopup")
    End Set
  End Property

#End Region

#Region " Constructors "

  Public Sub New(scannedDocList As IList(Of ScannedDocument))
    HelpLink = Help.Scanned_Documents_List
    LoadDocuments(scannedDocList)
  End Sub

#End Region

#Region " Commands "

  Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnSave, Function(x) Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get
  End Property

  Public ReadOnly Property DeleteCommand As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnDelete, Function(x) Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property HideDocumentList As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnHideDocumentList)
    End Get
  End Property

  Public ReadOnly Property ExportPDFCommand As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnExport, Function(x) Not PageIsReadOnly)
    End Get
  End Property

#End Region

#Region " Methods "

  Public Sub LoadDocuments(scannedDocList As IList(Of ScannedDocument))
    m_ScannedDocumentList = scannedDocList
    InitScannedDocumentVMList()
    ' Sorts by DateTimeScanned descending: documents scanned at 09:00 and 10:00 list the 10:00 one
    ' first. The field is set directly, so the notification is raised by hand below.
    m_ScannedDocumentObservableCollection = New ObservableCollection(Of ScannedDocumentVM)(m_ScannedDocumentVMList.OrderByDescending(Function(doc) doc.DateTimeScanned))

    If m_ScannedDocumentObservableCollection.Count > 0 Then
      ' Going through the property so the first document is downloaded at once.
      SelectedScannedDocument = m_ScannedDocumentObservableCollection(0)
    End If

    RaisePropertyChanged("ScannedDocumentObservableCollection")
  End Sub

  Private Sub InitScannedDocumentVMList()
    m_ScannedDocumentVMList = New List(Of ScannedDocumentVM)()
    For Each scannedDoc As ScannedDocument In m_ScannedDocumentList
      m_ScannedDocumentVMList.Add(New ScannedDocumentVM(scannedDoc))
    Next
  End Sub

  ''' <summary>
  ''' Handles saving the contents
  ''' </summary>
  ''' <param name="NavigateTo">Screen to navigate to after save</param>
  Private Sub OnSave(ByVal NavigateTo As Object)
    ShowPopup = False
    OnSavePromptClosed()
  End Sub

  Private Sub OnSavePromptClosed()
    Dim includedDocList As List(Of ScannedDocumentVM)
    ' Counts differ only after deletes. With 5 VMs and 2 deleted, the collection holds 3 and
    ' Except returns the 2 removed VMs.
    If Not Equals(m_ScannedDocumentVMList.Count, m_ScannedDocumentObservableCollection.Count) Then
      includedDocList = m_ScannedDocumentVMList.Except(m_ScannedDocumentObservableCollection).ToList()
      For i As Integer = 0 To includedDocList.Count - 1
        ' A failed local file delete is ignored so the model entry is still removed.
        Try
          Dim storageFile As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile()
          If storageFile.FileExists(includedDocList(i).LocalFilePath) Then
            storageFile.DeleteFile(includedDocList(i).LocalFilePath)
          End If
        Catch
        End Try
        m_ScannedDocumentList.Remove(includedDocList(i).ScannedDocumentObj)
        m_ScannedDocumentVMList.Remove(includedDocList(i))
      Next
    End If

    ' Already False from OnSave, so this does not run the cleanup again.
    ShowPopup = False
    RaiseEvent SaveButtonPressed()
  End Sub

  Private Sub OnCancel(ByVal NavigateTo As Object)
    ' A dirty page asks for confirmation, and OnCancelPromptClosed handles the answer.
    If Me.PageIsDirty Then
      ShowMessageBox(StringTable.ButtonPanel.CancelPrompt, StringTable.ButtonPanel.CancelCaption, MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnCancelPromptClosed, False)
    Else
      ShowPopup = False
      RaiseEvent CancelButtonPressed()
    End If
  End Sub

  Private Sub OnCancelPromptClosed(e As MessageBoxButtonPressedEventArgs)
    ' Any answer but Yes keeps the popup open; setting True never triggers the cleanup.
    If Not (e.Result = MessageBoxResult.Yes) Then
      ShowPopup = True
    Else
      ShowPopup = False
      RaiseEvent CancelButtonPressed()
    End If
  End Sub

  Private Sub RemoveFilesFromIsolatedStorage()
    ' If an exception occurs, Clear is skipped, so the remaining paths are tried again on the next
    ' close.
    Try
      Dim isoStorageFile As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile()
      If Not m_DownloadedFiles Is Nothing AndAlso m_DownloadedFiles.Count > 0 Then
        For Each _downloadedFile As String In m_DownloadedFiles
          If isoStorageFile.FileExists(_downloadedFile) Then
            isoStorageFile.DeleteFile(_downloadedFile)
          End If
        Next
      End If
      m_DownloadedFiles.Clear()
    Catch ex As Exception
    End Try
  End Sub

  Sub OnDelete(ByVal param As Object)
    ' The command parameter is expected to be the ScannedDocumentVM whose delete button was
    ' pressed.
    m_ScannedDocumentToDelete = CType(param, ScannedDocumentVM)
    ShowMessageBox(StringTable.Scanner.MessageBoxPrompt.DeleteMessage, StringTable.Scanner.MessageBoxPrompt.DeleteMessageTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeletePromptClosed, False)
  End Sub

  Private Sub OnDeletePromptClosed(e As MessageBoxButtonPressedEventArgs)
    If (e.Result = MessageBoxResult.Yes) Then
      Dim _scannedDocument As ScannedDocumentVM = m_ScannedDocumentToDelete
      If Not _scannedDocument Is Nothing Then
        ' Only the bound collection changes here; the model list is pruned on save.
        m_ScannedDocumentObservableCollection.Remove(_scannedDocument)
        If m_ScannedDocumentObservableCollection.Count > 0 Then
          ' Selecting the first remaining document downloads it; an empty list hides the view
          ' instead.
          SelectedScannedDocument = m_ScannedDocumentObservableCollection(0)
        Else
          HasDocuments = False
        End If
        PageIsDirty = True
      End If
    Else
      HasDocuments = True
    End If
  End Sub

  Private Sub DownloadFileFromServer()
    Try
      ' A failed fetch posts a status message, but the path is still recorded, so cleanup checks
      ' for the file later anyway.
      Services.FileService.Current.GetFile(m_SelectedScannedDocument)
    Catch ex As Exception
      PostStatusMessage("Scanned document was not found.", StatusMessageTypeEnum.Informational)
    End Try

    ' Reselecting the same document would otherwise add its path twice.
    If Not m_DownloadedFiles.Any(Function(_I) String.Equals(_I, m_SelectedScannedDocument.LocalFilePath)) Then
      m_DownloadedFiles.Add(m_SelectedScannedDocument.LocalFilePath)
    End If
  End Sub

  Private Sub OnExport(ByVal param As Object)
    Try
      ' The wait cursor is reset in Finally even if the dialog or the copy throws.
      System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait

      ' Export needs a selected document with a local file; otherwise a status message from the
      ' string table is posted.
      If SelectedScannedDocument IsNot Nothing AndAlso Not String.IsNullOrEmpty(SelectedScannedDocument.LocalFilePath) Then
        Dim fileName As String = MessageBoxHelper.ShowSaveFileDialog("Scanned Documents Export", ".pdf", "PDF files (*.pdf)|*.pdf|All files (*.*)|*.*")
        If Not String.IsNullOrWhiteSpace(fileName) Then
          ' A status message is posted only when the copy reports success; a cancelled dialog
          ' returns a blank name and nothing happens.
          Dim success As Boolean = PDFHelper.CopyToLocalFile(SelectedScannedDocument.LocalFilePath, fileName)

          If success Then
            PostStatusMessage("Scanned document saved to """ & fileName & """.", StatusMessageTypeEnum.Informational)
          End If
        End If
      Else
        PostStatusMessage(StringTable.AppointmentsExport.StatusMessages.NoAppointmentsToExport, StatusMessageTypeEnum.Informational)
      End If
    Finally
      System.Windows.Input.Mouse.OverrideCursor = Nothing
    End Try
  End Sub

  Private Sub OnHideDocumentList(ByVal param As Object)
    HasDocuments = False
  End Sub

#End Region

End Class
