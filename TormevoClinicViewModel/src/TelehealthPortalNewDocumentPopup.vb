' Backs a popup where the user picks a local file and types a description, then packages the
' file's bytes into a TelehealthCommDocument handed to listeners through NewDocumentAdded.
' Browsing checks the file size against the configured limit and records the file name and path.
' Save checks that a file and a description are present, reads the file, raises the event and
' hides the popup by setting ShowPopup to False. Storing the document is left to whoever handles
' the event.
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.IO
Public Class TelehealthPortalNewDocumentPopup
    Inherits ViewModelBase

#Region "Events"
    Public Event NewDocumentAdded(NewDocument As TelehealthCommDocument)
#End Region

#Region "Fields"
    Private m_ShowPopup As Boolean
    Private m_documentDescription As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' These auto-properties raise no change notice on their own; methods that change them raise it
    ''' explicitly.
    ''' </summary>
    Public Property FamilyID As Integer
    Public Property IndividualID As Integer
    Public Property IsSaveEnabled As Boolean
    Public Property UploadFilePath As String
    Public Property UploadFileName As String
    Public Property Comments As String
    Public Property IsImportant As Boolean

    Public Property DocumentDescription() As String
        Get
            Return m_documentDescription
        End Get
        Set(ByVal value As String)
            m_documentDescription = value
            RaisePropertyChanged("DocumentDescription")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#End Region

#Region "Methods"
    Public Sub New()
        IsSaveEnabled = True
        PageIsDirty = False
    End Sub

    Public Sub ClearUploadObj()
        UploadFilePath = String.Empty
        UploadFileName = String.Empty
        RaisePropertyChanged("UploadFileName", "UploadFilePath")
    End Sub
    Protected Sub OnBrowseToFileCommand(ByVal param As Object)
        Dim dlg = New System.Windows.Forms.OpenFileDialog()
        ' Clearing before the dialog opens means that cancelling it leaves no file selected.
        ClearUploadObj()
        With dlg
            .Filter = "Allowed Types|*.doc;*.docx;*.pdf;*.jpg;*.jpeg;*.png"
            .Title = UploadFileName
            .CheckFileExists = True
            .CheckPathExists = True
        End With

        ' Display OpenFileDialog by calling ShowDialog method 
        Dim result As System.Windows.Forms.DialogResult = dlg.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(dlg.FileName)

            ' The limit is in KB and defaults to Integer.MaxValue when not configured. Sizes use
            ' 1000, not 1024: a limit of 5000 KB allows 5,000,000 bytes and shows "5.00" MB, and a
            ' 6,200,000-byte file is reported as "6.20". CLng keeps the multiplication from
            ' overflowing Integer.
            Dim MaxFileSizeKB = SystemConfiguration.Current.MaxPDFFileSizeKB.GetValueOrDefault(Integer.MaxValue)
            Dim MaxFileSizeMB = ((MaxFileSizeKB / 1000).ToString("N2"))
            If fileInfo.Length > CLng(MaxFileSizeKB) * 1000 Then
                Dim docSizeMB As String = Decimal.Divide(New Decimal(fileInfo.Length), New Decimal(1000000)).ToString("N2")
                Dim ErroMsg As String = String.Format(StringTable.Scanner.ValidationErrorMessages.PDFFileSizeTooLarge, docSizeMB, MaxFileSizeMB)
                ' Earlier errors are replaced by this one, and since name and path were already
                ' cleared, an oversized file leaves nothing selected.
                ClearAllValidationErrors()
                AddValidationError("UploadFileName", ErroMsg, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                Return
            End If

            UploadFileName = System.IO.Path.GetFileName(dlg.FileName)
            UploadFilePath = System.IO.Path.GetFullPath(dlg.FileName)
            Dim scanPage As TwainScanPage = New TwainScanPage()
            scanPage.LocalFileLocation = dlg.FileName
            RaisePropertyChanged("UploadFileName")
        End If

    End Sub
    Private Sub Initialize(commDocument As TelehealthCommDocument)
        IsSaveEnabled = True
    End Sub
#End Region

#Region "Command Handlers"
    Private Sub OnSave(ByVal param As Object)

        ' Errors from an earlier attempt are cleared so that only the current problems are shown.
        ClearAllValidationErrors()
        'New Document would have empty UploadFileName
        If Not String.IsNullOrWhiteSpace(UploadFilePath) AndAlso Not String.IsNullOrWhiteSpace(UploadFileName) AndAlso Not String.IsNullOrWhiteSpace(DocumentDescription) Then
            Try
                ' The whole file is read into memory; a read failure propagates out of the
                ' handler, and the event is not raised.
                Dim fileBits As New MemoryStream(IO.File.ReadAllBytes(UploadFilePath))
                Dim arrBytes() As Byte = fileBits.ToArray()

                Dim commDoc = New TelehealthCommDocument() With {.Description = DocumentDescription, .Comments = Comments, .DocumentContent = arrBytes, .DocumentName = UploadFileName, .IsImportant = IsImportant}
                ' The event is raised before the popup closes, so handlers see it while the popup
                ' is still shown.
                RaiseEvent NewDocumentAdded(commDoc)
                OnCancel(Nothing)
                ClosePopup()
            Finally
            End Try

        Else
            ' File and description are checked independently, so both errors can appear together.
            If String.IsNullOrWhiteSpace(UploadFilePath) Or String.IsNullOrWhiteSpace(UploadFileName) Then
                AddValidationError("UploadFileName", "File Required", MessageType.Erratum)
            End If
            If String.IsNullOrWhiteSpace(DocumentDescription) Then
                AddValidationError("DocumentDescription", "Document Description Required", MessageType.Erratum)
            End If
            RaisePropertyChanged("UploadFileName", "UploadFilePath", "DocumentDescription")
            IsValidationErrorSummaryVisible = True
        End If

    End Sub
    Private Sub OnCancel(ByVal Obj As Object)
        ClosePopup()
    End Sub

#End Region


#Region "Supporting Functions"
    Private Sub ClosePopup()
        ShowPopup = False
    End Sub

#End Region

#Region "Command Declarations"
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SaveDocumentCommand() As ICommand
        Get
            ' Saving is disabled while the page is read-only.
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BrowseToFileCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBrowseToFileCommand)
        End Get
    End Property
#End Region
End Class
