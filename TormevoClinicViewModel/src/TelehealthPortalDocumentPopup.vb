' Backs a telehealth portal document popup that works in one of two modes. The grid constructor
' loads the portal document results for a family or an individual and picks one scanned-document
' kind from the data type and the individual's child status. On save, it downloads each checked
' result to local storage, persists it as a scanned document of that kind and raises the matching
' import event. The single-document constructor writes one document's content into the isolated
' storage root so the view can show it, and save then exports a copy through a save-file dialog.
' Both cancel and save end in ClosePopup, which blanks the viewer and hides the popup.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports System.IO
Imports Tormevo.Framework.Security
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Tormevo.Model
Imports Tormevo.General.ViewModel
Imports Tormevo.Clinic.ViewModel.Extensions


Public Class TelehealthPortalDocumentPopup
    Inherits ViewModelBase

    ''' <summary>
    ''' Plain auto-property with no change notification, so every writer below raises
    ''' "ViewDocumentSelected" itself. It starts as the blank-page URI, and ClosePopup restores that
    ''' value.
    ''' </summary>
    Public Property ViewDocumentSelected As String = "about:blank"

    ''' <summary>
    ''' Of the four import events, RaiseScannedDocumentEvent raises at most one per save, for the
    ''' first list that holds documents.
    ''' </summary>
    Public Event TelehealthContactScannedDocumentImport(ByVal ScannedDocuments As List(Of ContactScannedDocument))
    Public Event TelehealthChildScannedDocumentImport(ByVal ScannedDocuments As List(Of ChildScannedDocument))
    Public Event TelehealthPregnancyScannedDocumentImport(ByVal ScannedDocuments As List(Of PregnancyScannedDocument))
    Public Event TelehealthMedicalDocumenationScannedDocumentImport(ByVal ScannedDocuments As List(Of Model.MedicalDocumentationScannedDocument))
    Public Event UpdateFirstReadDate(ByVal DocID As Integer)

#Region "Command"

    ''' <summary>
    ''' Each getter builds a new RelayCommand on every read. Cancel removes viewed files before
    ''' closing the popup.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    ''' <summary>
    ''' Save either imports the checked grid rows or exports the single viewed document, depending
    ''' on whether PortalDocumentResults has rows.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property ViewTelehealthDocumentCommand As ICommand
        Get
            ' The command can run only while SecurityManager.HasAccess returns True for the right
            ' passed here.
            Return New RelayCommand(AddressOf OnViewTelehealthDocument, Function() SecurityManager.HasAccess(10203, True))
        End Get
    End Property

#End Region

#Region "Property"

    ''' <summary>
    ''' The Family ID to retrieve Scanned Documents for.
    ''' </summary>
    Public Property FamilyID As Integer

    ''' <summary>
    ''' Used for the individual lookup and for the individual-level result query when FamilyID is
    ''' not positive.
    ''' </summary>
    Public Property IndividualID As Integer

    ''' <summary>
    ''' Set only when IndividualID is positive; otherwise it stays Nothing and is passed as Nothing
    ''' to every ScannedDocumentHelper.
    ''' </summary>
    Private Property Individual As Individual

    ''' <summary>
    ''' viewmodel object type
    ''' </summary>
    Public Property ViewModelDataType As TelehealthDataType

#Region "ScannedDocument Lists"
    ' Contact Lists

    ''' <summary>
    ''' Contact List
    ''' </summary>
    Public Property ContactScannedDocuments As List(Of ContactScannedDocument)

    ''' <summary>
    ''' Child List
    ''' </summary>
    Public Property ChildScannedDocuments As List(Of ChildScannedDocument)

    ''' <summary>
    ''' Pregnancy List
    ''' </summary>
    Public Property PregnancyScannedDocuments As List(Of PregnancyScannedDocument)

    ''' <summary>
    ''' Medical Documenation List
    ''' </summary>
    Public Property MedicalDocumentationScannedDocuments As List(Of MedicalDocumentationScannedDocument)

#End Region

    ''' <summary>
    ''' Is Save Button enabled
    ''' </summary>
    Public Property IsSaveEnabled As Boolean

    ''' <summary>
    ''' The type of Scanned Document being imported. 
    ''' </summary>
    Private Property THScannedDocumentType As TelehealthScannedDocumentType

    ''' <summary>
    ''' Is individual submitted a child
    ''' </summary>
    Private Property IsChild As Boolean


    ''' <summary>
    ''' Never assigned by the single-document constructor, so it stays Nothing there; that is what
    ''' sends OnSave down the export branch.
    ''' </summary>
    Private m_PortalDocumentResults As List(Of TelehealthDocumentResult)
    Property PortalDocumentResults As List(Of TelehealthDocumentResult)
        Get
            Return m_PortalDocumentResults
        End Get

        Set(ByVal value As List(Of TelehealthDocumentResult))
            m_PortalDocumentResults = value
            RaisePropertyChanged("PortalDocumentResults")
        End Set
    End Property

#Region "Individual Selection"

    ''' <summary>
    ''' GetDocumentAndSaveToLocalStorage reads it for the extension fallback and writes the
    ''' downloaded path back to it.
    ''' </summary>
    Private m_SelectedDocumentResult As TelehealthDocumentResult
    Property SelectedDocument As TelehealthDocumentResult
        Get
            Return m_SelectedDocumentResult
        End Get

        Set(ByVal value As TelehealthDocumentResult)
            m_SelectedDocumentResult = value
            RaisePropertyChanged("SelectedDocument")
        End Set
    End Property

    Private m_SelectedDocumentPath As String
    Property SelectedDocumentPath As String
        Get
            Return m_SelectedDocumentPath
        End Get

        Set(ByVal value As String)
            m_SelectedDocumentPath = value
            RaisePropertyChanged("SelectedDocumentPath")
        End Set
    End Property

    Private m_SelectedFileImage As BitmapImage
    Property SelectedFileImage As BitmapImage
        Get
            Return m_SelectedFileImage
        End Get

        Set(ByVal value As BitmapImage)
            m_SelectedFileImage = value
            RaisePropertyChanged("SelectedFileImage")
        End Set
    End Property

#End Region

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' ClosePopup sets this to False; the change notification lets the view hide the popup.
    ''' </summary>
    Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get

        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property


    Private m_DocumentGridDisplay As Boolean
    ''' <summary>
    ''' Assigned only by the constructors and raises no notification: True in grid mode, False for a
    ''' single document. DeleteViewedFilesFromLocalStorage deletes files only when it is True.
    ''' </summary>
    Property DocumentGridDisplay As Boolean
        Get
            Return m_DocumentGridDisplay
        End Get

        Set(ByVal value As Boolean)
            m_DocumentGridDisplay = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' The properties are assigned before Initialize because Initialize reads DataType, FamilyID
    ''' and IndividualID to query results and choose the document kind. PageIsDirty is cleared last,
    ''' so the popup starts as not dirty.
    ''' </summary>
    Public Sub New(ByVal DataType As TelehealthDataType, ByVal FamilyID As Integer, ByVal IndividualID As Integer)
        Me.MessageBoxVM = New MessageBoxVM()

        ' Override default
        Me.DocumentGridDisplay = True
        Me.ViewModelDataType = DataType
        Me.FamilyID = FamilyID
        Me.IndividualID = IndividualID

        Initialize()
        PageIsDirty = False
    End Sub


    ''' <summary>
    ''' Single-document mode: FamilyID, IndividualID and the result list stay unset, and save
    ''' becomes enabled only once the file is written.
    ''' </summary>
    Public Sub New(ByVal document As Model.TelehealthCommDocument)
        Me.MessageBoxVM = New MessageBoxVM()

        Me.DocumentGridDisplay = False

        Initialize(document)
        PageIsDirty = False
    End Sub

#Region "Initialize Methods"

    Private Sub Initialize(ByVal document As Model.TelehealthCommDocument)

        ' A missing document or a content ID of zero or less closes the popup at once through
        ' OnCancel, with nothing written.
        If document IsNot Nothing AndAlso document.TelehealthDocumentContentID > 0 Then
            Dim telehealthDocumentContent As TelehealthDocumentContent = TelehealthPortalData.GetTelehealthDocumentContent(document.TelehealthDocumentContentID)

            Dim byteArray() As Byte = telehealthDocumentContent.DocumentContent
            Dim contentStream = New System.IO.MemoryStream(byteArray)

            Dim isoStore As System.IO.IsolatedStorage.IsolatedStorageFile = Tormevo.Framework.FileStorage.GetIsolatedStorageFile()
            Dim targetFile As String = String.Empty
            ' The on-disk root directory of the isolated store is read from a non-public field by
            ' reflection, because the viewer needs a plain file path.
            Dim dir As String = isoStore.GetType().GetField("m_RootDir", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).GetValue(isoStore).ToString()
            Try
                ' Only the file-name part of DocumentName is used, kept inside the root; a
                ' rejected name throws, and the Catch below reports that as a warning.
                targetFile = GetStorageTargetPath(dir, document.DocumentName)

                ' FileMode.Create overwrites an earlier file with the same name, and
                ' FileShare.Delete lets the file be deleted while this stream is open.
                Using outStream As New IO.FileStream(targetFile, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Delete)

                    contentStream.WriteTo(outStream)
                    Me.ViewDocumentSelected = targetFile
                End Using
                ' Reached only after the bytes are written, so a failed write leaves save disabled
                ' and the viewer on the blank page.
                Me.IsSaveEnabled = True
            Catch ex As Exception
                PostStatusMessage("Document could not be opened: " + ex.Message, StatusMessageTypeEnum.Warning)
            Finally
                ' Raised in Finally so the view refreshes on success and on failure alike.
                RaisePropertyChanged("ViewDocumentSelected")
            End Try
        Else
            OnCancel(Nothing)
        End If

    End Sub

    Private Sub Initialize()

        ' Fetched first; the empty lists below are filled only by OnSave.
        Me.PortalDocumentResults = GetPortalDocumentResults()
        Me.ContactScannedDocuments = New List(Of ContactScannedDocument)()
        Me.ChildScannedDocuments = New List(Of ChildScannedDocument)()
        Me.PregnancyScannedDocuments = New List(Of PregnancyScannedDocument)()
        Me.MedicalDocumentationScannedDocuments = New List(Of MedicalDocumentationScannedDocument)()

        If Me.IndividualID > 0 Then
            Me.Individual = Family.GetIndividual(IndividualID)
            ' Without a positive IndividualID, IsChild stays False, which leads to the pregnancy
            ' kind for the DocumentType data type.
            Me.IsChild = Individual.IsChild
        End If

        ' Must come after IsChild is set, because the DocumentType case branches on it.
        Me.THScannedDocumentType = GetTelehealthScannedDocumentType()

        ' Set Save Button Visability 
        Dim NoDocsDataTypes As New List(Of TelehealthDataType) From {TelehealthDataType.GenInfo, TelehealthDataType.Contacts, TelehealthDataType.FamilyMembers}
        ' Save is disabled for GenInfo, Contacts and FamilyMembers.
        Me.IsSaveEnabled = Not (NoDocsDataTypes.Contains(Me.ViewModelDataType))

        ' For example, DataType DocumentType with IndividualID 0 leaves IsChild False, so save is
        ' disabled here even though the kind resolves to pregnancy.
        If ViewModelDataType = TelehealthDataType.DocumentType And IsChild = False Then
            Me.IsSaveEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' A positive FamilyID takes precedence; otherwise the query runs for IndividualID, which may
    ''' be zero or less.
    ''' </summary>
    Private Function GetPortalDocumentResults() As List(Of TelehealthDocumentResult)

        If Me.FamilyID > 0 Then
            Return TelehealthPortalData.GetTelehealthPortalDocumentResultsForFamily(Me.FamilyID, Me.ViewModelDataType)
        Else
            Return TelehealthPortalData.GetTelehealthPortalDocumentResultsForIndividual(Me.IndividualID, Me.ViewModelDataType)
        End If

    End Function

#End Region

#Region "Save/Create Methods"


    Private Sub OnSave(ByVal Obj As Object)
        Dim selectedPortalResults As List(Of TelehealthDocumentResult)

        ' An empty or missing result list, including single-document mode, falls through to the
        ' export branch.
        If Me.PortalDocumentResults IsNot Nothing AndAlso Me.PortalDocumentResults.Count > 0 Then
            selectedPortalResults = Me.PortalDocumentResults.Where(Function(x) x.IsChecked = True).ToList()

            ' With no checked rows nothing is created and no event is raised, but ClosePopup still
            ' runs at the end.
            If selectedPortalResults.Any() Then
                Dim ScanHelper As New ScannedDocumentHelper()

                For Each row In selectedPortalResults

                    ' Retrieve Document from Telehealth Database and save to local storage
                    If row.FilePath.IsEmpty() Then
                        ' A row that already has a local path reuses that file instead of
                        ' downloading again. An empty returned path means no bytes came back.
                        row.FilePath = GetDocumentAndSaveToLocalStorage(row.TelehealthDocumentID, row.FileExt)
                    End If
                    ' The helper built before the loop is replaced for every row. The title, path,
                    ' file type and scanned-by values of each new document are read from this
                    ' helper.
                    ScanHelper = New ScannedDocumentHelper(row, ViewModelDataType, Individual)

                    'create scannedDocument
                    Select Case THScannedDocumentType
                        Case TelehealthScannedDocumentType.ChildScannedDocument
                            Me.ChildScannedDocuments.Add(CreateChildScannedDocument(ScanHelper))
                        Case TelehealthScannedDocumentType.PregnancyScannedDocument
                            Me.PregnancyScannedDocuments.Add(CreatePregnancyScannedDocument(ScanHelper))
                        Case TelehealthScannedDocumentType.MedicalDocumentAndEvaluation
                            Me.MedicalDocumentationScannedDocuments.Add(CreateMedicalDocumentationScannedDocument(ScanHelper))
                        Case Else
                            Me.ContactScannedDocuments.Add(CreateContactScannedDocument(ScanHelper))
                    End Select
                Next
                ' The grid branch ends with ClosePopup only, not OnCancel, so the files written
                ' for checked rows stay on disk. The new documents reference them through
                ' LocalFilePath.
                RaiseScannedDocumentEvent()
            End If

        Else

            ' Export branch: the suggested file name comes from the viewed file's path, and
            ' Finally always removes viewed files and closes the popup, even if the copy throws.
            Try
                If Not String.IsNullOrEmpty(ViewDocumentSelected) Then
                    Dim filename As String = System.IO.Path.GetFileName(ViewDocumentSelected)
                    Dim fileExtension As String = System.IO.Path.GetExtension(ViewDocumentSelected)

                    Dim fileDestPath As String = MessageBoxHelper.ShowSaveFileDialog("Document Export",
                                                                                Nothing,
                                                                                Nothing,
                                                                                filename,
                                                                                Nothing, Nothing)
                    Dim successful = False

                    ' A blank path from the dialog is treated as a cancelled export.
                    If Not String.IsNullOrWhiteSpace(fileDestPath) Then
                        ' PDF files are copied with PDFHelper and all other files with
                        ' FileStorage; the extension check ignores case.
                        If fileExtension.Equals(".pdf", StringComparison.OrdinalIgnoreCase) Then
                            successful = Tormevo.Model.PDFHelper.CopyToLocalFile(ViewDocumentSelected, fileDestPath)
                        Else
                            successful = FileStorage.CopyToLocalFile(ViewDocumentSelected, fileDestPath)
                        End If

                        ' A copy that reports failure posts no message.
                        If successful Then
                            PostStatusMessage("Copy of document saved to """ + fileDestPath + """.", StatusMessageTypeEnum.Informational)
                        End If
                    Else
                        PostStatusMessage("Document export cancelled.", StatusMessageTypeEnum.Informational)
                    End If
                End If
            Finally
                ' Any wait cursor override is cleared before closing.
                Mouse.OverrideCursor = Nothing
                OnCancel(Nothing)

            End Try


        End If

        ' After the export branch this repeats ClosePopup, which leaves the same blank, hidden
        ' state.
        ClosePopup()
    End Sub

#Region "File Utility"

    ' Contact Create Save CreateContactScannedDocument
    Private Function CreateContactScannedDocument(ByVal ScanHelper As ScannedDocumentHelper) As ContactScannedDocument

        ' All four create functions differ only in the document type they build. They stamp
        ' DateTimeScanned with the current time and save the document immediately.
        Dim newScannedDocument As New ContactScannedDocument() With {
            .Title = ScanHelper.Title,
            .LocalFilePath = ScanHelper.FilePath,
            .FileType = ScanHelper.FileType,
            .DateTimeScanned = TormevoDateTime.Now,
            .ScannedBy = ScanHelper.ScannedBy
        }
        ' The ID returned by the save is stored on the object, so event handlers receive persisted
        ' documents.
        newScannedDocument.ScannedDocumentID = ScannedDocument.SaveScannedDocument(newScannedDocument)

        Return newScannedDocument
    End Function

    Private Function CreateChildScannedDocument(ByVal ScanHelper As ScannedDocumentHelper) As ChildScannedDocument

        ' Same steps as the contact version, for child documents.
        Dim newScannedDocument As New ChildScannedDocument() With {
            .Title = ScanHelper.Title,
            .LocalFilePath = ScanHelper.FilePath,
            .FileType = ScanHelper.FileType,
            .DateTimeScanned = TormevoDateTime.Now,
            .ScannedBy = ScanHelper.ScannedBy
        }
        newScannedDocument.ScannedDocumentID = ScannedDocument.SaveScannedDocument(newScannedDocument)

        Return newScannedDocument
    End Function

    Private Function CreatePregnancyScannedDocument(ByVal ScanHelper As ScannedDocumentHelper) As PregnancyScannedDocument

        ' Same steps as the contact version, for pregnancy documents.
        Dim newScannedDocument As New PregnancyScannedDocument() With {
            .Title = ScanHelper.Title,
            .LocalFilePath = ScanHelper.FilePath,
            .FileType = ScanHelper.FileType,
            .DateTimeScanned = TormevoDateTime.Now,
            .ScannedBy = ScanHelper.ScannedBy
        }
        newScannedDocument.ScannedDocumentID = ScannedDocument.SaveScannedDocument(newScannedDocument)

        Return newScannedDocument
    End Function


    Private Function CreateMedicalDocumentationScannedDocument(ByVal ScanHelper As ScannedDocumentHelper) As MedicalDocumentationScannedDocument

        ' Same steps as the contact version, for medical documentation documents.
        Dim newScannedDocument As New MedicalDocumentationScannedDocument() With {
            .Title = ScanHelper.Title,
            .LocalFilePath = ScanHelper.FilePath,
            .FileType = ScanHelper.FileType,
            .DateTimeScanned = TormevoDateTime.Now,
            .ScannedBy = ScanHelper.ScannedBy
        }
        newScannedDocument.ScannedDocumentID = ScannedDocument.SaveScannedDocument(newScannedDocument)

        Return newScannedDocument
    End Function

    ''' <summary>
    ''' DocumentType maps to child for a child and to pregnancy otherwise; MedicalDocumentation maps
    ''' to medical documentation and evaluation; every other data type falls back to contact.
    ''' </summary>
    Private Function GetTelehealthScannedDocumentType() As TelehealthScannedDocumentType
        Dim scannedDocumentType As TelehealthScannedDocumentType = TelehealthScannedDocumentType.ContactScannedDocument

        Select Case ViewModelDataType
            Case TelehealthDataType.DocumentType
                If IsChild Then
                    scannedDocumentType = TelehealthScannedDocumentType.ChildScannedDocument
                Else
                    scannedDocumentType = TelehealthScannedDocumentType.PregnancyScannedDocument
                End If
            Case TelehealthDataType.MedicalDocumentation
                scannedDocumentType = TelehealthScannedDocumentType.MedicalDocumentAndEvaluation
            Case Else
                scannedDocumentType = TelehealthScannedDocumentType.ContactScannedDocument
        End Select

        Return scannedDocumentType
    End Function


    ''' <summary>
    ''' The checks run in a fixed order, and only the first non-empty list is raised. The lists are
    ''' never cleared, so each event carries every document this instance has added.
    ''' </summary>
    Private Sub RaiseScannedDocumentEvent()

        If Me.ContactScannedDocuments.Any() Then
            RaiseEvent TelehealthContactScannedDocumentImport(Me.ContactScannedDocuments)

        ElseIf Me.ChildScannedDocuments.Any() Then
            RaiseEvent TelehealthChildScannedDocumentImport(Me.ChildScannedDocuments)

        ElseIf Me.PregnancyScannedDocuments.Any() Then
            RaiseEvent TelehealthPregnancyScannedDocumentImport(Me.PregnancyScannedDocuments)

        ElseIf Me.MedicalDocumentationScannedDocuments.Any() Then
            RaiseEvent TelehealthMedicalDocumenationScannedDocumentImport(Me.MedicalDocumentationScannedDocuments)
        End If
    End Sub

#End Region

#End Region

#Region "View Telehealth Doc"

    Private Sub OnViewTelehealthDocument(ByVal value As Object)

        ' A Nothing argument does nothing, and the previous document stays shown.
        If value IsNot Nothing Then

            ' The view is blanked first, so if loading fails it stays empty instead of showing the
            ' previous document.
            Me.ViewDocumentSelected = ""
            RaisePropertyChanged("ViewDocumentSelected")

            'load document object to .pdf file in isolated storage, and return that filepath to the wpf webbrowser.   
            Dim PortalResult As TelehealthDocumentResult = CType(value, TelehealthDocumentResult)
            Dim Doc As TelehealthCommDocument = PortalResult.ToTelehealthCommDocument
            ' A result with no content ID leaves the viewer blank.
            If Doc IsNot Nothing AndAlso Doc.TelehealthDocumentContentID > 0 Then
                Dim telehealthDocumentContent As TelehealthDocumentContent = TelehealthPortalData.GetTelehealthDocumentContent(Doc.TelehealthDocumentContentID)

                Dim byteArray() As Byte = telehealthDocumentContent.DocumentContent
                Dim contentStream = New System.IO.MemoryStream(byteArray)

                Dim isoStore As System.IO.IsolatedStorage.IsolatedStorageFile = Tormevo.Framework.FileStorage.GetIsolatedStorageFile()
                Dim targetFile As String = String.Empty
                Dim dir As String = isoStore.GetType().GetField("m_RootDir", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).GetValue(isoStore).ToString()
                Try
                    ' Viewing another document with the same name overwrites the earlier file in
                    ' the storage root.
                    targetFile = GetStorageTargetPath(dir, Doc.DocumentName)

                    Using outStream As New IO.FileStream(targetFile, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Delete)

                        contentStream.WriteTo(outStream)
                        Me.ViewDocumentSelected = targetFile
                    End Using
                Catch ex As Exception
                    PostStatusMessage("Document could not be opened: " + ex.Message, StatusMessageTypeEnum.Warning)
                Finally
                    RaisePropertyChanged("ViewDocumentSelected")
                End Try

            End If

        End If
    End Sub

#End Region

#Region "File Utility"

    ''' <summary>
    ''' Returns an empty string when the portal returns no bytes, and in that case writes nothing to
    ''' storage.
    ''' </summary>
    Private Function GetDocumentAndSaveToLocalStorage(ByVal TelehealthDocumentID As Integer, Optional ByVal FileExtention As String = Nothing) As String

        Dim FilePath As String = String.Empty
        Dim storage As FileStorage = New FileStorage()

        Dim byteArray As Byte() = TelehealthPortalData.GetTelehealthPortalDocument(TelehealthDocumentID)
        If Not byteArray Is Nothing Then
            ' An empty extension falls back to the selected document's extension and records
            ' the new path on SelectedDocument, only when that is the same document.
            Dim isSelectedDocument As Boolean = SelectedDocument IsNot Nothing AndAlso SelectedDocument.TelehealthDocumentID = TelehealthDocumentID
            Dim Extension As String = If(FileExtention.IsEmpty AndAlso isSelectedDocument, SelectedDocument.FileExt, FileExtention)
            ' FileStorage chooses the file name and returns the full path of the new file.
            FilePath = storage.ImportBytesToIsolatedStorageFile(byteArray, Extension)
            If FileExtention.IsEmpty AndAlso isSelectedDocument Then
                SelectedDocument.FilePath = FilePath
            End If
        End If

        Return FilePath
    End Function

    ''' <summary>
    ''' For example, root "C:\iso" and name "sub\scan.pdf" give "C:\iso\scan.pdf". A name of ".."
    ''' resolves outside the root, and an empty name resolves to the root itself; both throw
    ''' UnauthorizedAccessException.
    ''' </summary>
    Private Shared Function GetStorageTargetPath(ByVal dir As String, ByVal documentName As String) As String
        ' A single trailing separator is added so the prefix test cannot match a sibling folder
        ' whose name starts with the root's name.
        Dim root As String = Path.GetFullPath(dir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(Path.Combine(root, Path.GetFileName(documentName)))
        If Not target.StartsWith(root, StringComparison.OrdinalIgnoreCase) OrElse target.Length <= root.Length Then
            Throw New UnauthorizedAccessException()
        End If
        Return target
    End Function

    ''' <summary>
    ''' Returns Nothing on any failure, for example a relative path, which Uri rejects.
    ''' </summary>
    Private Function CreateImageFromFile(ByVal FilePath As String) As BitmapImage
        Try
            ' Create our new image and set the source from the selected item
            Dim image As New BitmapImage()
            image.BeginInit()
            ' OnLoad reads the whole file during EndInit, so the file is not kept open afterwards.
            image.CacheOption = BitmapCacheOption.OnLoad
            image.UriSource = New Uri(FilePath)
            image.EndInit()

            Return image
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub DeleteViewedFilesFromLocalStorage()

        ' Only grid mode deletes anything, and only files recorded on the results' FilePath. The
        ' file written for a single document is not removed here.
        If DocumentGridDisplay Then
            ' Delete Viewed Docs 
            For Each portalContent In PortalDocumentResults
                If Not String.IsNullOrEmpty(portalContent.FilePath) Then
                    FileStorage.DeleteLocalFile(portalContent.FilePath)
                End If
            Next
        End If

        ' Cleared without notification; ClosePopup sets the final value and raises the change.
        Me.ViewDocumentSelected = ""
    End Sub


    ''' <summary>
    ''' Also called when the single-document constructor gets no usable document, and from the
    ''' export Finally.
    ''' </summary>
    Private Sub OnCancel(Obj As Object)
        DeleteViewedFilesFromLocalStorage()
        ClosePopup()
    End Sub

#End Region
    ''' <summary>
    ''' Can be called more than once; each call leaves the same blank, hidden state.
    ''' </summary>
    Private Sub ClosePopup()
        ViewDocumentSelected = "about:blank"
        RaisePropertyChanged("ViewDocumentSelected")
        Me.ShowPopup = False
    End Sub

End Class
