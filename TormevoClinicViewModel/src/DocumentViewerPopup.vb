' Shows one telehealth communication document in a popup. The constructor fetches the document's
' stored bytes, writes them to a file under the isolated storage root, and publishes that path
' through ViewDocumentSelected so the view can open it. The save command copies that file to a
' location the user picks. Every exit path, whether save or cancel, goes through ClosePopup, which
' hides the popup and, when a document was loaded, raises UpdateFirstReadDate with its ID.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Reflection
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Model

Partial Public Class DocumentViewerPopup
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised on close with the loaded document's ID; it is not raised when no document was loaded,
    ''' because DocumentID then stays 0.
    ''' </summary>
    Public Event UpdateFirstReadDate(DocID As Integer)
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Public ReadOnly Property SaveDocumentCommand As ICommand
        Get
            ' Each read builds a new command, and it can run only while the page is not read-only.
            Return New RelayCommand(AddressOf OnSave, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public Property FamilyID As Integer
    Public Property IndividualID As Integer

    Public Property ViewDocumentSelected As String
    Public Property IsSaveEnabled As Boolean = True
    Public Property DocumentID As Integer

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            Me.m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Sub New(document As TelehealthCommDocument)
        Me.MessageBoxVM = New MessageBoxVM()
        Me.Initialize(document)
        Me.PageIsDirty = False
    End Sub

    Private Sub Initialize(commDocument As TelehealthCommDocument)

        ' Without a stored content ID the popup closes at once; DocumentID is still 0 at that
        ' point, so closing raises no UpdateFirstReadDate event.
        If (commDocument IsNot Nothing) AndAlso (commDocument.TelehealthDocumentContentID > 0) Then
            DocumentID = commDocument.ID
            Dim documentContent As TelehealthDocumentContent = TelehealthPortalData.GetTelehealthDocumentContent(commDocument.TelehealthDocumentContentID)
            Dim buffer As Byte() = documentContent.DocumentContent

            Dim stream = New MemoryStream(buffer)
            Dim storage As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile


            Dim docOutputFile = String.Empty
            ' The isolated store's physical root path is read by reflection from its non-public
            ' m_RootDir field, so the document can be written as an ordinary file and later opened
            ' by path.
            Dim RootDirectorypath = storage.[GetType]().GetField("m_RootDir", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(storage).ToString()
            ' GetFileName strips any directory part of the stored name, so the file lands directly
            ' in the root, and FileMode.Create overwrites an earlier copy with the same name.
            docOutputFile = System.IO.Path.Combine(RootDirectorypath, System.IO.Path.GetFileName(commDocument.DocumentName))
            Using file = New FileStream(docOutputFile, FileMode.Create, FileAccess.Write, FileShare.Delete)
                stream.WriteTo(file)
                ViewDocumentSelected = docOutputFile
                RaisePropertyChanged("ViewDocumentSelected")
            End Using
            IsSaveEnabled = True
        Else
            OnCancel(Nothing)
        End If



    End Sub

    Private Sub OnSave(param As Object)
        Try
            If (Not String.IsNullOrEmpty(ViewDocumentSelected)) Then
                Dim nameOfDoc As String = System.IO.Path.GetFileName(ViewDocumentSelected)
                Dim extension As String = Path.GetExtension(ViewDocumentSelected)
                Dim selectedFile As String = MessageBoxHelper.ShowSaveFileDialog("Document Export", Nothing, Nothing, nameOfDoc, Nothing, Nothing)
                Dim success As Boolean = False
                If Not String.IsNullOrWhiteSpace(selectedFile) Then
                    ' The comparison ignores case, so "scan.PDF" also goes through PDFHelper;
                    ' every other extension is copied by FileStorage.
                    If extension.Equals(".pdf", StringComparison.OrdinalIgnoreCase) Then
                        success = PDFHelper.CopyToLocalFile(ViewDocumentSelected, selectedFile)
                    Else
                        success = FileStorage.CopyToLocalFile(ViewDocumentSelected, selectedFile)
                    End If

                    If success Then
                        ' export succeeded, show the exported file location
                        Me.PostStatusMessage("Copy of document saved to """ + selectedFile + """.", StatusMessageTypeEnum.Informational)
                    End If
                Else
                    Me.PostStatusMessage("Document export cancelled.", StatusMessageTypeEnum.Informational)
                End If
            End If
        Finally
            ' This runs even if the copy throws or the dialog is cancelled, so the cursor is reset
            ' and the popup always closes after a save attempt.
            Mouse.OverrideCursor = Nothing
            OnCancel(Nothing)
        End Try
    End Sub

    Private Sub OnCancel(ByVal Obj As Object)
        ClosePopup()
    End Sub
    Private Sub ClosePopup()
        If DocumentID > 0 Then
            RaiseEvent UpdateFirstReadDate(DocumentID)
        End If
        Me.ShowPopup = False
    End Sub
End Class
