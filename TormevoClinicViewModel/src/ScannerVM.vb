' Collects pages for a ScannedDocument inside a popup, either from a TWAIN scanner or from one PDF
' the user picks, and lets the user reorder, delete, preview and clear them before saving. Scanner
' work runs through StartAsynchronousTasks in three steps. Scan loads the source list. A change
' notification for SelectedTwainSource starts a capability load. OnScan starts a scan, and the
' manager's ImageScanned callback stores each image and its thumbnail and inserts the page after
' the current selection. Code that edits the page list copies it, changes the copy and reassigns
' it, because the setter only notifies on a new reference. Many derived Can* flags are
' re-announced together by UpdateEditFlags. The last source, feeder and duplex choices are read
' from ScanDefaults.txt in the constructor and written back after each successful scan.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Scanning
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class ScannerVM
    Inherits PopupBase

    ''' <summary>
    ''' Raised only at the end of OnClosePopup, after validation passes and the document has been
    ''' filled in.
    ''' </summary>
    Public Event SaveButtonPressed()
    ''' <summary>
    ''' Raised by OnConfirmedCancelPopup after the pages and the PDF fields have been cleared.
    ''' </summary>
    Public Event CancelButtonPressed()

    ''' <summary>
    ''' The setter calls RaisePropertyChanged directly instead of ProcessPropertyChanged, and
    ''' notifies only when the value actually changes; the constructor sets it to False.
    ''' </summary>
    Public Property AdvancedScanningFeaturesEnabled() As Boolean

        Get
            Return m_AdvancedScanningFeaturesEnabled
        End Get

        Set(ByVal Value As Boolean)

            If m_AdvancedScanningFeaturesEnabled <> Value Then

                m_AdvancedScanningFeaturesEnabled = Value
                RaisePropertyChanged("AdvancedScanningFeaturesEnabled")
            End If
        End Set
    End Property
    Private m_AdvancedScanningFeaturesEnabled As Boolean

#Region "Members"

    ''' <summary>
    ''' Set once in the constructor from its argument. OnClosePopup writes title, comment, PDF path,
    ''' scan time and user into it, but only on a successful save.
    ''' </summary>
    Private m_ScannedDocument As Tormevo.Model.ScannedDocument

#Region "Document Members"

#Region "Document Title"

    Public ReadOnly Property ScannedDocument As Tormevo.Model.ScannedDocument
        Get
            Return m_ScannedDocument
        End Get
    End Property

    ''' <summary>
    ''' Blank or whitespace-only input is stored as Nothing and anything else is trimmed, so "  Scan
    ''' 1 " stores "Scan 1". The comparison is against the raw value, so assigning "  Scan 1 " again
    ''' still notifies, but it stores the same text. OnPropertyChangedValidate flags a Nothing title
    ''' as required.
    ''' </summary>
    Public Property Title() As String
        Get
            Return m_Title
        End Get

        Set(ByVal value As String)
            If Not Object.Equals(m_Title, value) Then
                If String.IsNullOrWhiteSpace(value) Then
                    m_Title = Nothing
                Else
                    m_Title = value.Trim()
                End If

                ProcessPropertyChanged("Title")
            End If
        End Set
    End Property
    Private m_Title As String

    ''' <summary>
    ''' Normalised the same way as Title: blank becomes Nothing and other text is trimmed.
    ''' OnPropertyChangedValidate has no rule for it, so an empty comment is allowed on save.
    ''' </summary>
    Public Property Comment() As String
        Get
            Return m_Comment
        End Get

        Set(ByVal Value As String)
            If Not Object.Equals(m_Comment, Value) Then
                If String.IsNullOrWhiteSpace(Value) Then
                    m_Comment = Nothing
                Else
                    m_Comment = Value.Trim()
                End If

                ProcessPropertyChanged("Comment")
            End If
        End Set
    End Property
    Private m_Comment As String

#End Region

#Region "Pdf File properties"
    ''' <summary>
    ''' Compared by reference, so only a new list counts as a change. OnThreadedLoadTwainSources
    ''' replaces it wholesale and marks every entry as 32-bit.
    ''' </summary>
    Public Property TwainSources() As List(Of TwainSource)
        Get
            Return m_TwainSources
        End Get

        Set(ByVal Value As List(Of TwainSource))
            If m_TwainSources IsNot Value Then
                m_TwainSources = Value

                ProcessPropertyChanged(False, "TwainSources")
            End If
        End Set
    End Property
    Private m_TwainSources As New List(Of TwainSource)

    ''' <summary>
    ''' Compared by reference, so a new TwainSource object with the same Name still counts as a
    ''' change. OnPropertyChangedValidate answers a change notification under this name by loading
    ''' the capabilities of the new source.
    ''' </summary>
    Public Property SelectedTwainSource() As TwainSource
        Get
            Return m_SelectedTwainSource
        End Get

        Set(ByVal Value As TwainSource)
            If m_SelectedTwainSource IsNot Value Then
                m_SelectedTwainSource = Value

                ProcessPropertyChanged(False, "SelectedTwainSource")
            End If
        End Set
    End Property
    Private m_SelectedTwainSource As TwainSource

    ''' <summary>
    ''' Compared by reference, so changing the list in place would raise no notification.
    ''' DeletePages and AddScanPage build a new list and assign it here. ExchangePages sets the
    ''' field and raises the change itself. The order of this list is the page order passed to
    ''' CreateScannedPDF.
    ''' </summary>
    Public Property ScanPages() As List(Of TwainScanPage)
        Get
            Return m_ScanPages
        End Get

        Set(ByVal Value As List(Of TwainScanPage))
            If m_ScanPages IsNot Value Then
                m_ScanPages = Value

                ProcessPropertyChanged(False, "ScanPages")
            End If
        End Set
    End Property
    Private m_ScanPages As New List(Of TwainScanPage)

    ''' <summary>
    ''' Besides notifying its own name, the setter refreshes every derived flag, because move,
    ''' delete and preview availability all depend on which page is selected.
    ''' </summary>
    Public Property SelectedScanPage() As TwainScanPage
        Get
            Return m_SelectedScanPage
        End Get

        Set(ByVal Value As TwainScanPage)
            If m_SelectedScanPage IsNot Value Then
                m_SelectedScanPage = Value

                ProcessPropertyChanged(False, "SelectedScanPage")
                UpdateEditFlags()
            End If
        End Set
    End Property
    Private m_SelectedScanPage As TwainScanPage

    ''' <summary>
    ''' The setter raises no notification under its own name. It relies on UpdateEditFlags, whose
    ''' list includes CanScanFromTray. Only the capability loader assigns it.
    ''' </summary>
    Public Property CanScanFromTray() As Boolean
        Get
            Return m_CanScanFromTray
        End Get

        Set(ByVal Value As Boolean)
            If m_CanScanFromTray <> Value Then
                m_CanScanFromTray = Value
                UpdateEditFlags()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The backing store is a private auto-property rather than a field. The same pattern is used
    ''' for the feeder and duplex capabilities.
    ''' </summary>
    Private Property m_CanScanFromTray() As Boolean

    Public Property CanScanFromFeeder() As Boolean
        Get
            Return m_CanScanFromFeeder
        End Get

        Set(ByVal Value As Boolean)
            If m_CanScanFromFeeder <> Value Then
                m_CanScanFromFeeder = Value
                UpdateEditFlags()
            End If
        End Set
    End Property
    Private Property m_CanScanFromFeeder() As Boolean

    ''' <summary>
    ''' The user's choice, copied into manager.ScanFromFeederSelected when a scan starts and saved
    ''' as a default after a successful scan. The capability loader presets it.
    ''' </summary>
    Public Property ScanFromFeeder() As Boolean
        Get
            Return m_ScanFromFeeder
        End Get

        Set(ByVal Value As Boolean)
            If m_ScanFromFeeder <> Value Then
                m_ScanFromFeeder = Value

                ProcessPropertyChanged(False, "ScanFromFeeder")
            End If
        End Set
    End Property
    Private m_ScanFromFeeder As Boolean

    Public Property CanScanDuplex() As Boolean
        Get
            Return m_CanScanDuplex
        End Get

        Set(ByVal Value As Boolean)
            If m_CanScanDuplex <> Value Then
                m_CanScanDuplex = Value
                UpdateEditFlags()
            End If
        End Set
    End Property
    Private Property m_CanScanDuplex() As Boolean

    ''' <summary>
    ''' Copied into manager.ScanDuplexSelected when a scan starts. The capability loader only leaves
    ''' it True when the device reports duplex support.
    ''' </summary>
    Public Property ScanDuplex() As Boolean
        Get
            Return m_ScanDuplex
        End Get

        Set(ByVal Value As Boolean)
            If m_ScanDuplex <> Value Then
                m_ScanDuplex = Value

                ProcessPropertyChanged(False, "ScanDuplex")
            End If
        End Set
    End Property
    Private m_ScanDuplex As Boolean

    ''' <summary>
    ''' These three are Nullable, so Nothing means no saved value or an unreadable line. The
    ''' capability loader then falls back to what the device supports. They are loaded from
    ''' ScanDefaults.txt and rewritten by OnSaveScanningDefaults.
    ''' </summary>
    Private m_LastOpenedTwainSource As String
    Private m_LastScanFromFeeder As Boolean?
    Private m_LastScanDuplex As Boolean?


    ''' <summary>
    ''' Full path of the PDF the user browsed to. DeletePages compares each page file with it so
    ''' that the user's own file is never deleted from disk. Assigning String.Empty stores Nothing.
    ''' </summary>
    Public Property PDFFileNameAndPath() As String
        Get
            Return m_PdfFileNameAndPath
        End Get

        Set(ByVal Value As String)
            If Not Object.Equals(m_PdfFileNameAndPath, Value) Then
                If String.IsNullOrWhiteSpace(Value) Then
                    m_PdfFileNameAndPath = Nothing
                Else
                    m_PdfFileNameAndPath = Value.Trim()
                End If

                ProcessPropertyChanged("PDFFileNameAndPath")
            End If
        End Set
    End Property
    Private m_PdfFileNameAndPath As String

    ''' <summary>
    ''' A non-blank value does three things: CreateScannedPDF copies the file bytes instead of
    ''' building a PDF from images, OnClosePopup keeps the page files, and CanUploadDocument can
    ''' become True. Setting String.Empty stores Nothing.
    ''' </summary>
    Public Property PDFFileName() As String
        Get
            Return m_PdfFileName
        End Get

        Set(ByVal Value As String)
            If Not Object.Equals(m_PdfFileName, Value) Then
                If String.IsNullOrWhiteSpace(Value) Then
                    m_PdfFileName = Nothing
                Else
                    m_PdfFileName = Value.Trim()
                End If

                ProcessPropertyChanged("PDFFileName")
            End If
        End Set
    End Property
    Private m_PdfFileName As String

    ''' <summary>
    ''' Normalised like its siblings, but unlike them the setter raises no change notification.
    ''' </summary>
    Public Property PDFFilePath() As String
        Get
            Return m_PdfFilePath
        End Get

        Set(ByVal Value As String)
            If Not Object.Equals(m_PdfFilePath, Value) Then
                If String.IsNullOrWhiteSpace(Value) Then
                    m_PdfFilePath = Nothing
                Else
                    m_PdfFilePath = Value.Trim()
                End If
            End If
        End Set
    End Property
    Private m_PdfFilePath As String

#End Region

#End Region

#End Region
#Region "Properties"

    ''' <summary>
    ''' Save reuses the base class's close command rather than a command of its own; the save work
    ''' happens in the OnClosePopup override.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return MyBase.BPCloseCommand
        End Get
    End Property

    ''' <summary>
    ''' Each read creates a new RelayCommand with no can-execute predicate. Availability is exposed
    ''' separately through the Can* properties, which UpdateEditFlags re-announces.
    ''' </summary>
    Public ReadOnly Property ScanCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnScan)
        End Get
    End Property

    Public ReadOnly Property RescanCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRescan)
        End Get
    End Property

    Public ReadOnly Property DeletePageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeletePage)
        End Get
    End Property

    Public ReadOnly Property MovePageLeftCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMovePageLeft)
        End Get
    End Property

    Public ReadOnly Property MovePageRightCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMovePageRight)
        End Get
    End Property

    Public ReadOnly Property PreviewPageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPreviewPage)
        End Get
    End Property

    Public ReadOnly Property PreviewPagesCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPreviewPages)
        End Get
    End Property

    Public ReadOnly Property ClearPagesCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearPages)
        End Get
    End Property

    Public ReadOnly Property BrowseToPDFFileCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBrowseToPDFFileCommand)
        End Get
    End Property

    Public ReadOnly Property HideImageViewerControl As ICommand
        Get
            Return New RelayCommand(AddressOf OnHideImageViewerControl)
        End Get
    End Property

    ''' <summary>
    ''' Example: a device that reports feeder support, with nothing loading, an editable page and no
    ''' upload in progress, gives True. When the capability load finds neither feeder nor tray, the
    ''' result is False whatever else holds.
    ''' </summary>
    Public ReadOnly Property CanScan() As Boolean
        Get
            Return Not PageIsReadOnly AndAlso
                   Not IsPageLoading AndAlso
                   (CanScanFromFeeder OrElse
                    CanScanFromTray) AndAlso
                   Not IsPDFFileUploadProcess
        End Get
    End Property

    ''' <summary>
    ''' The setter raises nothing, so the Can* flags that read it, CanScan and CanRescanPages, only
    ''' refresh at the next UpdateEditFlags. It is set by the DisableScannerButtons and
    ''' EnableScannerButtons commands.
    ''' </summary>
    Public Property IsPDFFileUploadProcess() As Boolean
        Get
            Return m_IsPDFFileUploadProcess
        End Get
        Set
            m_IsPDFFileUploadProcess = Value
        End Set
    End Property
    Private m_IsPDFFileUploadProcess As Boolean = False


    ''' <summary>
    ''' The non-short-circuit Or evaluates both sides. Saving is possible with visible pages and a
    ''' usable scanner, or with an uploadable PDF. So a picked PDF whose file exists allows saving
    ''' even when no scanner is available.
    ''' </summary>
    Public ReadOnly Property CanSave() As Boolean
        Get
            Return (CanViewPages AndAlso
                   CanScan) Or
                   CanUploadDocument
        End Get
    End Property

    Public ReadOnly Property CanViewPage() As Boolean
        Get
            Return SelectedScanPage IsNot Nothing
        End Get

    End Property

    ''' <summary>
    ''' This also requires the viewer to be visible. While ShowLoadingIndicators has hidden it,
    ''' preview-all, clear and the scan half of CanSave are unavailable.
    ''' </summary>
    Public ReadOnly Property CanViewPages() As Boolean
        Get
            Return ScanPages IsNot Nothing AndAlso
                   ScanPages.Any() AndAlso
                   Not HideImageViewer
        End Get
    End Property

    ''' <summary>
    ''' Unlike CanViewPages, this ignores whether the image viewer is hidden.
    ''' </summary>
    Public ReadOnly Property CanPreviewPages() As Boolean
        Get
            Return ScanPages IsNot Nothing AndAlso
                   ScanPages.Any()
        End Get
    End Property

    ''' <summary>
    ''' True even when the list is empty, as long as the list exists and no upload is in progress.
    ''' </summary>
    Public ReadOnly Property CanRescanPages() As Boolean
        Get
            Return Not IsPDFFileUploadProcess AndAlso
                   ScanPages IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Starts True, and the setter raises no notification. Of the derived flags, only CanViewPages
    ''' reads it, and it reaches the view through UpdateEditFlags.
    ''' </summary>
    Public Property HideImageViewer() As Boolean
        Get
            Return m_HideImageViewer
        End Get
        Set(ByVal value As Boolean)
            m_HideImageViewer = value
        End Set
    End Property
    Private m_HideImageViewer As Boolean = True

    ''' <summary>
    ''' Compares by reference with the first page. With pages A, B, C, selecting A gives False, and
    ''' selecting B or C gives True. CanMovePageRight mirrors this against the last page.
    ''' </summary>
    Public ReadOnly Property CanMovePageLeft() As Boolean
        Get
            Return ScanPages IsNot Nothing AndAlso
                   SelectedScanPage IsNot Nothing AndAlso
                   Not SelectedScanPage Is ScanPages.FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property CanMovePageRight() As Boolean
        Get
            Return ScanPages IsNot Nothing AndAlso
                   SelectedScanPage IsNot Nothing AndAlso
                   Not SelectedScanPage Is ScanPages.LastOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' Only the first page's file is checked. Browsing clears the list before adding the picked
    ''' PDF, so that PDF is page 0 here. The result is True only while PDFFileName is non-blank.
    ''' </summary>
    Public ReadOnly Property CanUploadDocument() As Boolean
        Get
            Return ScanPages IsNot Nothing AndAlso
                   ScanPages.Count > 0 AndAlso
                   System.IO.File.Exists(ScanPages(0).LocalFileLocation) AndAlso
                   PDFFileName IsNot Nothing AndAlso
                   PDFFileName.Length > 0
        End Get
    End Property


    ''' <summary>
    ''' Private, but it still sends notifications. It is seeded by OnLoadScanningDefaults and
    ''' updated by OnSaveScanningDefaults. GetDefaultTwainSource and the capability loader read it.
    ''' </summary>
    Private Property LastOpenedTwainSource As String
        Get
            Return m_LastOpenedTwainSource
        End Get

        Set(ByVal Value As String)
            If Not Object.Equals(m_LastOpenedTwainSource, Value) Then
                m_LastOpenedTwainSource = Value

                ProcessPropertyChanged(False, "LastOpenedTwainSource")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Object.Equals on the boxed Nullable values compares the Boolean values, and Nothing equals
    ''' only Nothing.
    ''' </summary>
    Private Property LastScanFromFeeder As Boolean?
        Get
            Return m_LastScanFromFeeder
        End Get

        Set(ByVal Value As Boolean?)
            If Not Object.Equals(m_LastScanFromFeeder, Value) Then
                m_LastScanFromFeeder = Value

                ProcessPropertyChanged(False, "LastScanFromFeeder")
            End If
        End Set
    End Property

    Private Property LastScanDuplex As Boolean?
        Get
            Return m_LastScanDuplex
        End Get

        Set(ByVal Value As Boolean?)
            If Not Object.Equals(m_LastScanDuplex, Value) Then
                m_LastScanDuplex = Value

                ProcessPropertyChanged(False, "LastScanDuplex")
            End If
        End Set
    End Property

    ''' <summary>
    ''' These label and tooltip properties each return a fixed text from StringTable.Scanner.Fields
    ''' for the view and hold no state.
    ''' </summary>
    Public ReadOnly Property TitleLabel() As String
        Get
            Return StringTable.Scanner.Fields.TitleLabel
        End Get
    End Property

    Public ReadOnly Property TitleTooltip() As String
        Get
            Return StringTable.Scanner.Fields.TitleTooltip
        End Get
    End Property


    Public ReadOnly Property CommentLabel() As String
        Get
            Return StringTable.Scanner.Fields.CommentLabel
        End Get
    End Property

    Public ReadOnly Property CommentTooltip() As String
        Get
            Return StringTable.Scanner.Fields.CommentTooltip
        End Get
    End Property

    Public ReadOnly Property ScannerLabel() As String
        Get
            Return StringTable.Scanner.Fields.ScannerLabel
        End Get
    End Property

    Public ReadOnly Property ScannerTooltip() As String
        Get
            Return StringTable.Scanner.Fields.ScannerTooltip
        End Get
    End Property

    Public ReadOnly Property PageSourceHeading() As String
        Get
            Return StringTable.Scanner.Fields.PageSourceHeading
        End Get
    End Property

    Public ReadOnly Property FeederLabel() As String
        Get
            Return StringTable.Scanner.Fields.FeederLabel
        End Get
    End Property

    Public ReadOnly Property FeederTooltip() As String
        Get
            Return StringTable.Scanner.Fields.FeederTooltip
        End Get
    End Property

    Public ReadOnly Property TrayLabel() As String
        Get
            Return StringTable.Scanner.Fields.TrayLabel
        End Get
    End Property

    Public ReadOnly Property TrayTooltip() As String
        Get
            Return StringTable.Scanner.Fields.TrayTooltip
        End Get
    End Property

    Public ReadOnly Property DuplexSourceHeading() As String
        Get
            Return StringTable.Scanner.Fields.DuplexSourceHeading
        End Get
    End Property

    Public ReadOnly Property OneSidedLabel() As String
        Get
            Return StringTable.Scanner.Fields.OneSidedLabel
        End Get
    End Property

    Public ReadOnly Property OneSidedTooltip() As String
        Get
            Return StringTable.Scanner.Fields.OneSidedTooltip
        End Get
    End Property

    Public ReadOnly Property TwoSidedLabel() As String
        Get
            Return StringTable.Scanner.Fields.TwoSidedLabel
        End Get
    End Property

    Public ReadOnly Property TwoSidedTooltip() As String
        Get
            Return StringTable.Scanner.Fields.TwoSidedTooltip
        End Get
    End Property

    Public ReadOnly Property CarouselLabel() As String
        Get
            Return StringTable.Scanner.Fields.CarouselLabel
        End Get
    End Property

    Public ReadOnly Property CarouselTooltip() As String
        Get
            Return StringTable.Scanner.Fields.CarouselTooltip
        End Get
    End Property

    Public ReadOnly Property ScanButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.ScanButtonLabel
        End Get
    End Property

    Public ReadOnly Property ScanButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.ScanButtonTooltip
        End Get
    End Property

    Public ReadOnly Property RescanButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.RescanButtonLabel
        End Get
    End Property

    Public ReadOnly Property RescanButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.RescanButtonTooltip
        End Get
    End Property

    Public ReadOnly Property DeletePageButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.DeletePageButtonLabel
        End Get
    End Property

    Public ReadOnly Property DeletePageButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.DeletePageButtonTooltip
        End Get
    End Property

    Public ReadOnly Property MovePageLeftButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.MovePageLeftButtonLabel
        End Get
    End Property

    Public ReadOnly Property MovePageLeftButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.MovePageLeftButtonTooltip
        End Get
    End Property

    Public ReadOnly Property MovePageRightButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.MovePageRightButtonLabel
        End Get
    End Property

    Public ReadOnly Property MovePageRightButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.MovePageRightButtonTooltip
        End Get
    End Property

    Public ReadOnly Property ScanPageLabel() As String
        Get
            Return StringTable.Scanner.Fields.ScanPageLabel
        End Get
    End Property

    Public ReadOnly Property ScanPageTooltip() As String
        Get
            Return StringTable.Scanner.Fields.ScanPageTooltip
        End Get
    End Property

    Public ReadOnly Property ClearPagesButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.ClearPagesButtonLabel
        End Get
    End Property

    Public ReadOnly Property ClearPagesButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.ClearPagesButtonTooltip
        End Get
    End Property

    Public ReadOnly Property PreviewPageButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.PreviewPageButtonLabel
        End Get
    End Property

    Public ReadOnly Property PreviewPageButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.PreviewPageButtonTooltip
        End Get
    End Property

    Public ReadOnly Property PreviewPagesButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.PreviewPagesButtonLabel
        End Get
    End Property

    Public ReadOnly Property PreviewPagesButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.PreviewPagesButtonTooltip
        End Get
    End Property

    Public ReadOnly Property SaveButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.SaveButtonLabel
        End Get
    End Property

    Public ReadOnly Property SaveButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.SaveButtonTooltip
        End Get
    End Property

    Public ReadOnly Property CancelButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.CancelButtonLabel
        End Get
    End Property

    Public ReadOnly Property CancelButtonTooltip() As String
        Get
            Return StringTable.Scanner.Fields.CancelButtonTooltip
        End Get
    End Property

    Public ReadOnly Property PdfFileLabel() As String
        Get
            Return StringTable.Scanner.Fields.PdfFileLabel
        End Get
    End Property

    Public ReadOnly Property PdfButtonLabel() As String
        Get
            Return StringTable.Scanner.Fields.PdfButtonLabel
        End Get
    End Property

#End Region
#Region "Constructor"
    ''' <summary>
    ''' scannedDoc may be Nothing; the viewer then starts hidden. Defaults are loaded last, so
    ''' LastOpenedTwainSource and the saved feeder and duplex choices are ready before Scan loads
    ''' the sources.
    ''' </summary>
    Public Sub New(ByVal scannedDoc As Tormevo.Model.ScannedDocument)
        MyBase.New()

        AdvancedScanningFeaturesEnabled = False

        ControlWidth = "750"
        ControlHeight = "450"

        m_ScannedDocument = scannedDoc

        ' AndAlso guards the Nothing case before either path is read. The viewer starts visible
        ' only when the document already has a local or a server file.
        If scannedDoc IsNot Nothing AndAlso _
           (scannedDoc.LocalFilePath IsNot Nothing Or
           scannedDoc.ServerFilePath IsNot Nothing) Then
            HideImageViewer = False
        Else
            HideImageViewer = True

        End If

        HelpLink = Help.Scan_Document

        OnLoadScanningDefaults()
    End Sub
#End Region
#Region "Popup Implementation"
    ''' <summary>
    ''' When any check fails, nothing is written and the popup stays open with its validation
    ''' errors. On success, the PDF is built from the pages in their current order. The page files
    ''' are then removed unless a PDF was picked, the dirty flag is reset, the popup closes and
    ''' SaveButtonPressed is raised.
    ''' </summary>
    Protected Overrides Sub OnClosePopup(Optional ByVal value As Object = Nothing)
        ClearAllValidationErrors()

        ' Errors are cleared first so stale ones can't block the save. Because of
        ' short-circuiting, the page-count check runs only when the title is valid and
        ' the page list exists.
        If ValidateProperties("Title") AndAlso
           ScanPages IsNot Nothing AndAlso
           ValidateProperties("ScannedDocument") Then

            With m_ScannedDocument
                .Title = m_Title
                .Comment = m_Comment
                ' The pages are passed in display order, so moving pages left or right changes the
                ' page order in the generated file.
                .LocalFilePath = CreateScannedPDF(ScanPages.ToArray())
                .DateTimeScanned = TormevoDateTime.Now
                .ScannedBy = Model.AppUser.LoggedInUser.UserName
            End With

            ' if user entered a file to open, don't delete it!
            If String.IsNullOrEmpty(PDFFileName) Then
                ' The page images and thumbnails have been copied into the generated PDF by now,
                ' so they can go. UpdateEditFlags follows because the DeletePages selection change
                ' ran against the old list.
                DeletePages(ScanPages.ToArray())
                UpdateEditFlags()
            End If

            PageIsDirty = False
            ShowPopup = False

            RaiseEvent SaveButtonPressed()
        End If
    End Sub
    ''' <summary>
    ''' The base class is called first, then every page file is removed and the PDF fields reset
    ''' before listeners hear of the cancel.
    ''' </summary>
    Protected Overrides Sub OnConfirmedCancelPopup()
        MyBase.OnConfirmedCancelPopup()

        ClearPDFUploadObj()
        RaiseEvent CancelButtonPressed()
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Indicators are shown on the calling thread before the work is queued, so the flags and
    ''' viewer update at once. OnThreadedScan runs with a Nothing argument.
    ''' </summary>
    Private Sub OnScan(ByVal param As Object)

        ShowLoadingIndicators()
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedScan, Nothing)})
    End Sub

    ''' <summary>
    ''' Emptying PDFFileName stores Nothing. That makes CanUploadDocument False and sends
    ''' CreateScannedPDF back to building from images.
    ''' </summary>
    Private Sub OnEnableScannerButtons(ByVal param As Object)
        Me.IsPDFFileUploadProcess = False
        Me.PDFFileName = String.Empty
    End Sub
    ''' <summary>
    ''' The setter raises nothing, so CanScan and CanRescanPages reflect this only after the next
    ''' UpdateEditFlags.
    ''' </summary>
    Private Sub OnDisableScannerButtons(ByVal param As Object)
        Me.IsPDFFileUploadProcess = True
    End Sub

    ''' <summary>
    ''' A scan happens only when a page is selected and the user answers Yes; all pages are then
    ''' discarded first. Without a selection, or on No, the viewer is simply shown again and no scan
    ''' runs.
    ''' </summary>
    Private Sub OnRescan(ByVal param As Object)
        If CanViewPage AndAlso
           MessageBoxHelper.Ask(StringTable.Scanner.MessageBoxPrompt.RescanPagesMessage,
                                 StringTable.Scanner.MessageBoxPrompt.RescanPagesTitle,
                                MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
            DeletePages(ScanPages.ToArray())
            UpdateEditFlags()

            OnScan(param)
        Else
            HideImageViewer = False
            UpdateEditFlags()
        End If
    End Sub

    ''' <summary>
    ''' DeletePages chooses the next selection; UpdateEditFlags then re-announces the flags against
    ''' the new list.
    ''' </summary>
    Private Sub OnDeletePage(ByVal param As Object)
        If SelectedScanPage IsNot Nothing AndAlso
           MessageBoxHelper.Ask(StringTable.Scanner.MessageBoxPrompt.DeletePageMessage,
                                 StringTable.Scanner.MessageBoxPrompt.DeletePageTitle,
                                 MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
            DeletePages(SelectedScanPage)
            UpdateEditFlags()
        End If
    End Sub

    ''' <summary>
    ''' Example: pages A, B, C with B selected give currentIndex 1 and newIndex 0, so the result is
    ''' B, A, C. ExchangePages leaves the selection on B, so repeated moves walk it further left
    ''' until CanMovePageLeft turns False.
    ''' </summary>
    Private Sub OnMovePageLeft(ByVal param As Object)
        If CanMovePageLeft Then
            Dim currentIndex As Integer = ScanPages.IndexOf(SelectedScanPage)
            Dim newIndex As Integer = currentIndex - 1

            ExchangePages(currentIndex, newIndex)
        End If
    End Sub

    Private Sub OnMovePageRight(ByVal param As Object)
        If CanMovePageRight Then
            Dim currentIndex As Integer = ScanPages.IndexOf(SelectedScanPage)
            Dim newIndex As Integer = currentIndex + 1

            ExchangePages(currentIndex, newIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds a PDF from just the selected page on every call and hands its path to PreviewHelper.
    ''' With a picked PDF, the file's bytes are copied instead.
    ''' </summary>
    Private Sub OnPreviewPage(ByVal param As Object)
        If CanViewPage Then
            PreviewHelper.PreviewFile(CreateScannedPDF(SelectedScanPage), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Needs the viewer visible as well as pages, because CanViewPages is used here rather than
    ''' CanPreviewPages.
    ''' </summary>
    Private Sub OnPreviewPages(ByVal param As Object)
        If CanViewPages Then
            PreviewHelper.PreviewFile(CreateScannedPDF(ScanPages.ToArray()), Nothing)
        End If
    End Sub

    Private Sub OnClearPages(ByVal param As Object)
        If CanViewPages AndAlso
           MessageBoxHelper.Ask(StringTable.Scanner.MessageBoxPrompt.ClearPagesMessage,
                                 StringTable.Scanner.MessageBoxPrompt.ClearPagesTitle,
                                 MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

            DeletePages(ScanPages.ToArray())
            UpdateEditFlags()
        End If
    End Sub

    ''' <summary>
    ''' The base class runs first, then rules are added per name. "ScannedDocument" is not a
    ''' property change here. It is the name OnClosePopup validates to demand at least one page, and
    ''' it relies on ScanPages having been checked for Nothing beforehand.
    ''' </summary>
    Protected Overrides Sub OnPropertyChangedValidate(e As PropertyChangedEventArgs)
        MyBase.OnPropertyChangedValidate(e)

        Select Case e.PropertyName
            Case "Title"
                If String.IsNullOrWhiteSpace(Title) Then
                    AddValidationError(e.PropertyName, StringTable.Scanner.ValidationErrorMessages.TitleRequired, MessageType.Erratum)
                End If

            ' This case adds no validation error; it queues OnThreadedLoadScanningCapabilities
            ' after showing the indicators.
            Case "SelectedTwainSource"
                'load scanning capabilities:
                ShowLoadingIndicators()
                StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedLoadScanningCapabilities, Nothing)})

            Case "ScannedDocument"
                If ScanPages.Count = 0 Then
                    AddValidationError(e.PropertyName, StringTable.Scanner.ValidationErrorMessages.ScannedDocumentRequired, MessageType.Erratum)
                End If

        End Select

    End Sub
    ''' <summary>
    ''' The existing pages are cleared before the dialog opens, so choosing Cancel still leaves an
    ''' empty list and a hidden viewer. An accepted file is checked against the size limit, then
    ''' added as the only page with no thumbnail.
    ''' </summary>
    Protected Sub OnBrowseToPDFFileCommand(ByVal param As Object)
        Dim ofdDialog As New System.Windows.Forms.OpenFileDialog

        ' clear any stored pages (also hides viewer)
        ClearPDFUploadObj()

        Dim browseResult As System.Windows.Forms.DialogResult

        With ofdDialog
            .Filter = "PDF Files(*.pdf)|*.pdf"
            .Title = Me.PDFFileName
            .CheckFileExists = True
            .CheckPathExists = True
        End With

        'Call method to display the dialog.
        browseResult = ofdDialog.ShowDialog()

        If browseResult = System.Windows.Forms.DialogResult.OK Then
            Dim pdfFile As IO.FileInfo = New IO.FileInfo(ofdDialog.FileName)
            ' The configured value in KB is converted to bytes (1000 per KB) before it is compared
            ' with the file length; when it isn't set, Integer.MaxValue KB applies. Display figures
            ' are in MB, as the message says, so 2,500 KB shows as "2.50".
            Dim maxFileSizeKBValue As Long = Tormevo.Model.SystemConfiguration.Current.MaxPDFFileSizeKB.GetValueOrDefault(Integer.MaxValue)
            Dim maxFileSizeInBytes As Long = maxFileSizeKBValue * 1000L
            Dim maxFileSizeInMb As String = (maxFileSizeKBValue / 1000).ToString("N2")

            ' A file exactly at the limit passes. For example, with 5,000 KB configured the limit
            ' is 5,000,000 bytes: a file of 5,000,000 bytes is accepted, and one of 5,000,001
            ' bytes is rejected with both figures shown as "5.00".
            If pdfFile.Length > maxFileSizeInBytes Then
                ' Decimal division gives the displayed size in MB to two places, e.g. 1,234,567
                ' bytes gives "1.23".
                Dim fileLengthStr As String = (New Decimal(pdfFile.Length) / 1000000D).ToString("N2")
                Dim msg As String = String.Format(StringTable.Scanner.ValidationErrorMessages.PDFFileSizeTooLarge, fileLengthStr, maxFileSizeInMb)

                ' A rejection only posts a status message, which LogMessage shows only while the
                ' popup is open. The Return skips the trailing flag refresh, and the list is
                ' already empty from the clear.
                LogMessage(msg)
                Return
            End If

            ' Both names are set before the page is added. DeletePages later compares the page's
            ' location with PDFFileNameAndPath to keep the user's file, and CanUploadDocument
            ' needs PDFFileName.
            Me.PDFFileName = System.IO.Path.GetFileName(ofdDialog.FileName)
            Me.PDFFileNameAndPath = ofdDialog.FileName

            ' add page to pages list 
            AddScanPage(ofdDialog.FileName, Nothing)

            ' show our pdf graphic 
            HideImageViewer = False
        End If

        ' update our UI
        ProcessPropertyChanged(False, "CanPreviewPages", "CanRescanPages", "CanViewPages", "CanScan", "CanUploadDocument")
        UpdateEditFlags()

    End Sub

    ''' <summary>
    ''' Hiding the viewer makes CanViewPages False, which disables preview-all, clear and the scan
    ''' half of CanSave until something shows the viewer again.
    ''' </summary>
    Protected Sub OnHideImageViewerControl(ByVal param As Object)
        HideImageViewer = True

        ProcessPropertyChanged(False, "CanScan")
        UpdateEditFlags()
    End Sub

    ''' <summary>
    ''' Entry point that opens the popup and queues loading of the source list. It does nothing
    ''' while the popup is already shown, and it returns True in both cases.
    ''' </summary>
    Public Function Scan() As Boolean
        If Not ShowPopup Then
            ShowLoadingIndicators()

            ShowPopup = True
            HideImageViewer = True

            ProcessPropertyChanged(False, "CanScan")

            StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedLoadTwainSources, Nothing)})
        End If

        Return True
    End Function

    ''' <summary>
    ''' Command wrappers that switch the PDF-upload mode flag. The enabling one also empties
    ''' PDFFileName.
    ''' </summary>
    Public ReadOnly Property DisableScannerButtons() As ICommand
        Get
            Return New RelayCommand(AddressOf OnDisableScannerButtons)
        End Get
    End Property
    Public ReadOnly Property EnableScannerButtons() As ICommand
        Get
            Return New RelayCommand(AddressOf OnEnableScannerButtons)
        End Get
    End Property

    ''' <summary>
    ''' The single place that re-announces every derived flag. It includes the three capability
    ''' properties, whose setters never notify under their own names. Call it after any change to
    ''' pages, selection, capabilities, loading state or viewer visibility.
    ''' </summary>
    Private Sub UpdateEditFlags()
        ProcessPropertyChanged(False, "CanScan", "CanViewPage", "CanMovePageLeft", "CanMovePageRight", "CanScanFromFeeder", "CanScanFromTray", "CanScanDuplex", "CanViewPages", "CanSave", "CanUploadDocument", "CanRescanPages", "CanPreviewPages")
    End Sub

    ''' <summary>
    ''' The threaded loaders and the scan call this at their start and HideLoadingIndicators in
    ''' their Finally blocks. The viewer is hidden after the flags are raised.
    ''' </summary>
    Public Overrides Sub ShowLoadingIndicators()
        MyBase.ShowLoadingIndicators()

        UpdateEditFlags()

        HideImageViewer = True
    End Sub

    ''' <summary>
    ''' This always shows the viewer again when loading ends, even if it was hidden before the work
    ''' started.
    ''' </summary>
    Public Overrides Sub HideLoadingIndicators()
        MyBase.HideLoadingIndicators()

        UpdateEditFlags()

        HideImageViewer = False
    End Sub

    ''' <summary>
    ''' Deletes every current page's files from disk, except a picked PDF, and resets the PDF name
    ''' and the viewer. Used by browsing and by cancel.
    ''' </summary>
    Public Sub ClearPDFUploadObj()

        ' Pages are deleted before the PDF names are reset. DeletePages spares only the file equal
        ' to PDFFileNameAndPath, so clearing the names first would delete the user's picked PDF.
        DeletePages(ScanPages.ToArray())
        UpdateEditFlags()

        PDFFileName = String.Empty
        PDFFileNameAndPath = String.Empty
        HideImageViewer = True
    End Sub
    ''' <summary>
    ''' ParamArray lets callers pass a single page or an array. The result is Nothing when no pages
    ''' are given. Otherwise PDFHelper returns the path of the produced file, built from the pages'
    ''' LocalFileLocation values in the given order.
    ''' </summary>
    Private Function CreateScannedPDF(ParamArray Pages As TwainScanPage()) As String
        If Pages IsNot Nothing AndAlso
           Pages.Any() Then

            ' A picked PDF is already a PDF, so its bytes are copied to storage instead of being
            ' rendered as a scanned document.
            If PDFFileName IsNot Nothing AndAlso
                PDFFileName.Trim.Length > 0 Then

                Return PDFHelper.CreateFileBytesToIsolatedStorageFile(Pages.Select(Function(p) p.LocalFileLocation).ToArray())
            Else
                Return PDFHelper.CreateScannedPDF(Pages.Select(Function(p) p.LocalFileLocation).ToArray())
            End If


        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Works on a copy, reassigns it to ScanPages, and only then deletes the files from disk. The
    ''' new selection is set before the list is reassigned, so every caller follows this with
    ''' UpdateEditFlags to re-evaluate the flags against the new list.
    ''' </summary>
    Private Sub DeletePages(ParamArray Pages As TwainScanPage())
        If ScanPages IsNot Nothing AndAlso
           Pages IsNot Nothing AndAlso
           Pages.Any() Then

            Dim ExistingPages = ScanPages.ToList()
            ' This is the highest original position among the removed pages, or -1 for pages that
            ' are not in the list. Example: deleting B from A, B, C, D gives 1, so C is selected
            ' next. Deleting D gives 3, which is out of range, so C, the last page, is selected.
            ' Deleting everything leaves Nothing selected.
            Dim maxIndexRemoved As Integer = Pages.Select(Function(p) ExistingPages.IndexOf(p)).Max()

            'first, actually remove selected pages from collection:
            ExistingPages.RemoveRange(Pages)

            'next, determine which page to select next
            If (0 <= maxIndexRemoved AndAlso maxIndexRemoved < ExistingPages.Count) Then
                SelectedScanPage = ExistingPages(maxIndexRemoved)
            Else
                SelectedScanPage = ExistingPages.LastOrDefault()
            End If

            ScanPages = ExistingPages

            'finally, delete disk files
            For Each page In Pages
                ' Each file gets its own Try, so one failure doesn't stop the rest. A page's main
                ' file is kept when it is the picked PDF, but its thumbnail is always deleted.
                ' File.Exists returns False for a Nothing path, so PDF pages without a thumbnail
                ' are skipped quietly.
                Try
                    If System.IO.File.Exists(page.LocalFileLocation) AndAlso
                       Not Object.Equals(page.LocalFileLocation, PDFFileNameAndPath) Then
                        System.IO.File.Delete(page.LocalFileLocation)
                    End If
                Catch
                    'ignore errors caused by file not found, unathorized access, etc...
                End Try

                Try
                    If System.IO.File.Exists(page.LocalThumbnailLocation) Then
                        System.IO.File.Delete(page.LocalThumbnailLocation)
                    End If
                Catch
                    'ignore errors caused by file not found, unathorized access, etc...
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Equal or out-of-range indices make this a no-op, and an empty or Nothing list allows no
    ''' swap. The selection is not touched, so the moved page stays selected.
    ''' </summary>
    Private Sub ExchangePages(ByVal SourceIndex As Integer, ByVal DestinationIndex As Integer)
        Dim pageCount As Integer = If(ScanPages Is Nothing, 0, ScanPages.Count)
        If SourceIndex <> DestinationIndex AndAlso
           0 <= SourceIndex AndAlso
           SourceIndex < pageCount AndAlso
           0 <= DestinationIndex AndAlso
           DestinationIndex < pageCount Then

            Dim NewPages = Me.ScanPages.ToList()
            Dim Temp = NewPages(DestinationIndex)
            NewPages(DestinationIndex) = NewPages(SourceIndex)
            NewPages(SourceIndex) = Temp

            ' The field is set directly and RaisePropertyChanged is called here, rather than going
            ' through the ScanPages setter.
            m_ScanPages = NewPages
            RaisePropertyChanged("ScanPages")

            UpdateEditFlags()
        End If
    End Sub

    ''' <summary>
    ''' Ends every running process named Twain32, which matches the helper executable passed to
    ''' CreateLicensedCopy. A process that can't be ended is skipped.
    ''' </summary>
    Private Sub CloseTwain32Processes()
        Dim twain32Processes = System.Diagnostics.Process.GetProcessesByName("Twain32")

        For Each proc In twain32Processes
            Try
                proc.Kill()
            Catch
                'do nothing
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Every scanner operation creates its own manager and disposes it in a Using block. Leftover
    ''' Twain32 processes are killed first. Cameras and WIA devices are excluded from the sources.
    ''' Scanned images and continue prompts are routed to this instance's handlers.
    ''' </summary>
    Private Function CreateTwainManager() As TwainManager
        CloseTwain32Processes()

        Dim manager = TwainManager.CreateLicensedCopy(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources\Scan\Twain32.exe"))

        manager.ExcludeCameras = True
        manager.ExcludeWIAs = True

        AddHandler manager.ImageScanned, AddressOf OnImageScanned
        AddHandler manager.ContinueScanning, AddressOf OnAskToContinueScanning

        Return manager
    End Function

    ''' <summary>
    ''' A remembered source name takes priority over the device's default. If the remembered name is
    ''' no longer installed, the later lookup in OnThreadedLoadTwainSources finds no match.
    ''' </summary>
    Private Function GetDefaultTwainSource(ByVal Manager As TwainManager) As String
        If Not String.IsNullOrWhiteSpace(LastOpenedTwainSource) Then
            Return LastOpenedTwainSource
        Else
            Return Manager.GetDefaultTwainSource()
        End If
    End Function

    ''' <summary>
    ''' Returns the saved feeder choice only when the manager's ImagingSource equals the remembered
    ''' source name; otherwise it returns Nothing.
    ''' </summary>
    Private Function GetDefaultCanScanFromFeederSelected(ByVal Manager As TwainManager) As Boolean?
        If Object.Equals(Manager.ImagingSource, LastOpenedTwainSource) Then
            Return LastScanFromFeeder
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' SyncLock Me serialises this with the capability load and the scan. The manager is disposed
    ''' before a source is selected.
    ''' </summary>
    Private Sub OnThreadedLoadTwainSources(ByVal value As Object)
        SyncLock Me
            Try
                Dim defaultTwainSource As String

                ShowLoadingIndicators()

                defaultTwainSource = String.Empty

                Dim nullableBoolean As Boolean?
                nullableBoolean = Nothing

                Using manager = CreateTwainManager()
                    Dim sources = manager.GetTwainSources()

                    Me.TwainSources = sources.Select(Function(s) New TwainSource With {.Name = s, .Is32Bit = True}).ToList()
                    defaultTwainSource = GetDefaultTwainSource(manager)
                End Using

                ' The match is on Name. If neither the remembered source nor the device default is
                ' in the list, the selection becomes Nothing, and the capability load then reports
                ' that a scanner is required.
                Me.SelectedTwainSource = Me.TwainSources.FirstOrDefault(Function(m) Object.Equals(m.Name, defaultTwainSource))

            Catch ex As Exception
                LogTwainResult(TwainManager.TwainResult.ExceptionOccured, ex.Message)
            Finally
                HideLoadingIndicators()
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns Nothing when SelectedTwainSource is Nothing, because the Catch absorbs the failed
    ''' member access.
    ''' </summary>
    Private Function GetTwainSourceName() As String
        Try
            Return Me.SelectedTwainSource.Name
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Capabilities are reset to False before the query. If the query fails or throws, feeder and
    ''' tray both stay False, so CanScan stays False.
    ''' </summary>
    Private Sub OnThreadedLoadScanningCapabilities(ByVal value As Object)
        SyncLock Me
            Try
                Dim twainSourceName As String

                ShowLoadingIndicators()

                Me.CanScanFromFeeder = False
                Me.CanScanFromTray = False
                Me.CanScanDuplex = False

                twainSourceName = GetTwainSourceName()

                ' Without a source name, no manager is created; only a validation error is added
                ' under SelectedTwainSource.
                If String.IsNullOrEmpty(twainSourceName) Then
                    AddValidationError("SelectedTwainSource", StringTable.Scanner.ValidationErrorMessages.ScannerRequired, MessageType.Erratum)
                Else
                    Dim result As TwainManager.TwainResult = TwainManager.TwainResult.Failure

                    Using manager = CreateTwainManager()
                        manager.ImagingSource = Me.SelectedTwainSource.Name

                        result = manager.CheckScannerSupport()

                        Me.CanScanFromFeeder = manager.CanScanFromFeeder
                        Me.CanScanFromTray = manager.CanScanFromTray
                        Me.CanScanDuplex = manager.CanScanDuplex

                        LogTwainResult(result, manager.LastExceptionMessage)
                    End Using
                End If

                ' Saved choices are reused only for the same source. Example: the same source
                ' supports feeder and tray and the saved feeder value is False, so the tray is
                ' used. Saved values only apply when the device can scan from feeder or tray. With
                ' a saved duplex True but no duplex support, AndAlso forces False. For another
                ' source, the feeder is preferred when available and duplex is on whenever it is
                ' supported.
                If Object.Equals(LastOpenedTwainSource, twainSourceName) AndAlso
                   (CanScanFromFeeder OrElse CanScanFromTray) Then
                    Me.ScanFromFeeder = If(LastScanFromFeeder, CanScanFromFeeder OrElse Not CanScanFromTray)
                    Me.ScanDuplex = CanScanDuplex AndAlso If(LastScanDuplex, CanScanDuplex)
                Else
                    Me.ScanFromFeeder = CanScanFromFeeder OrElse Not CanScanFromTray
                    Me.ScanDuplex = CanScanDuplex
                End If

            Catch ex As Exception
                LogTwainResult(TwainManager.TwainResult.ExceptionOccured, ex.Message)
            Finally
                HideLoadingIndicators()
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' The file holds three UTF-8 lines: source name, feeder choice, duplex choice. A missing or
    ''' empty file leaves all three values as Nothing. Each line has its own Try, so a line that
    ''' CBool can't convert leaves just that value unset.
    ''' </summary>
    Private Sub OnLoadScanningDefaults()
        Dim defaultsBytes As Byte()

        defaultsBytes = FileStorage.ReadLocalFile("ScanDefaults.txt")

        If defaultsBytes IsNot Nothing AndAlso
           defaultsBytes.Any() Then
            Using defaultsStream As New System.IO.MemoryStream
                defaultsStream.Write(defaultsBytes, 0, defaultsBytes.Length)
                defaultsStream.Seek(0, System.IO.SeekOrigin.Begin)

                Using defaultsReader As New System.IO.StreamReader(defaultsStream, System.Text.Encoding.UTF8)
                    Try
                        LastOpenedTwainSource = defaultsReader.ReadLine()
                    Catch
                        'do nothing --- use defaults instead if read fails...
                    End Try

                    Try
                        ' OnSaveScanningDefaults writes Booleans as "True" or "False", and CBool
                        ' reads those back.
                        LastScanFromFeeder = CBool(defaultsReader.ReadLine())
                    Catch
                        'do nothing --- use defaults instead if read fails...
                    End Try

                    Try
                        LastScanDuplex = CBool(defaultsReader.ReadLine())
                    Catch
                        'do nothing --- use defaults instead if read fails...
                    End Try
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Called only after a successful scan. It writes the same three-line layout that
    ''' OnLoadScanningDefaults reads. .Value can't fail here because both values were just assigned
    ''' from plain Booleans.
    ''' </summary>
    Private Sub OnSaveScanningDefaults()
        LastOpenedTwainSource = GetTwainSourceName()
        LastScanFromFeeder = ScanFromFeeder
        LastScanDuplex = ScanDuplex

        Using defaultsStream As New System.IO.MemoryStream
            Using defaultsWriter As New System.IO.StreamWriter(defaultsStream, System.Text.Encoding.UTF8)
                defaultsWriter.WriteLine(LastOpenedTwainSource)
                defaultsWriter.WriteLine(LastScanFromFeeder.Value)
                defaultsWriter.WriteLine(LastScanDuplex.Value)

                ' Flush moves the writer's buffered text into the MemoryStream. Without it,
                ' ToArray could return too few bytes.
                defaultsWriter.Flush()

                defaultsStream.Seek(0, System.IO.SeekOrigin.Begin)

                FileStorage.SaveToStoredFile("ScanDefaults.txt", defaultsStream.ToArray())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Set while a scan runs, so that a second request returns at once instead of waiting on the
    ''' lock.
    ''' </summary>
    Private m_Scanning As Boolean

    ''' <summary>
    ''' Pages arrive through OnImageScanned while manager.Scan runs. The source, feeder and duplex
    ''' choices are read from the current properties. The Finally always clears the scanning flag
    ''' and hides the indicators.
    ''' </summary>
    Private Sub OnThreadedScan(ByVal value As Object)

        ' This check runs before the lock is taken, so a request made during a scan is dropped
        ' rather than queued.
        If m_Scanning Then
            Return
        End If

        SyncLock Me
            Try
                m_Scanning = True

                HideImageViewer = True

                ShowLoadingIndicators()

                Using manager = CreateTwainManager()

                    manager.ImagingSource = GetTwainSourceName()
                    manager.ScanFromFeederSelected = Me.ScanFromFeeder
                    manager.ScanDuplexSelected = Me.ScanDuplex

                    Dim result = manager.Scan()

                    LogTwainResult(result, manager.LastExceptionMessage)

                    ' Defaults are saved only on Success; any other result is passed to
                    ' LogTwainResult and changes nothing.
                    If result = TwainManager.TwainResult.Success Then
                        OnSaveScanningDefaults()
                    End If
                End Using

            Catch ex As Exception
                LogTwainResult(TwainManager.TwainResult.ExceptionOccured, ex.Message)
            Finally
                m_Scanning = False
                HideLoadingIndicators()
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' The ByRef flag becomes True only when the user answers Yes; any other answer stops the scan.
    ''' </summary>
    Private Sub OnAskToContinueScanning(ByRef value As Boolean)
        value = (MessageBoxHelper.Ask(StringTable.Scanner.MessageBoxPrompt.ContinueMessage,
                                 StringTable.Scanner.MessageBoxPrompt.ContinueMessageTitle,
                                 MessageBoxButton.YesNo) = MessageBoxResult.Yes)
    End Sub

    ''' <summary>
    ''' Stores the full image as .jpg, then a thumbnail 96 pixels wide with proportional height.
    ''' Empty or Nothing image data is ignored. The page is added only when both storage paths are
    ''' non-blank.
    ''' </summary>
    Private Sub OnImageScanned(ByVal imgBytes As Byte())
        If imgBytes IsNot Nothing AndAlso
           imgBytes.Length > 0 Then

            With New FileStorage()
                Dim imageLocalFileLocation = .ImportBytesToIsolatedStorageFile(imgBytes, ".jpg")
                Dim imageThumbnailLocalFileLocation As String = imageLocalFileLocation

                Using imageStream As New System.IO.MemoryStream
                    imageStream.Write(imgBytes, 0, imgBytes.Length)
                    imageStream.Seek(0, System.IO.SeekOrigin.Begin)

                    Using scannedImage = System.Drawing.Image.FromStream(imageStream)
                        ' Example: a 2480 x 3508 image gives 96 * 3508 / 2480 = 135.79, which CInt
                        ' rounds to 136 pixels of height.
                        Dim width As Double = 96
                        Dim height As Double = (width * scannedImage.Height) / scannedImage.Width

                        Using thumbnailStream As New System.IO.MemoryStream
                            Using thumbImage = scannedImage.GetThumbnailImage(CInt(width), CInt(height), AddressOf OnThumbnailAbort, IntPtr.Zero)
                                thumbImage.Save(thumbnailStream, System.Drawing.Imaging.ImageFormat.Jpeg)
                                thumbnailStream.Seek(0, System.IO.SeekOrigin.Begin)
                            End Using

                            imageThumbnailLocalFileLocation = .ImportBytesToIsolatedStorageFile(thumbnailStream.ToArray(), ".jpg")
                        End Using
                    End Using
                End Using

                ' imageThumbnailLocalFileLocation starts as the image path, and the thumbnail
                ' import then replaces it with its own result.
                If Not String.IsNullOrWhiteSpace(imageLocalFileLocation) AndAlso
                   Not String.IsNullOrWhiteSpace(imageThumbnailLocalFileLocation) Then
                    AddScanPage(imageLocalFileLocation, imageThumbnailLocalFileLocation)
                End If
            End With

        End If
    End Sub

    ''' <summary>
    ''' GetThumbnailImage requires an abort callback; returning False never aborts.
    ''' </summary>
    Private Function OnThumbnailAbort() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The new page goes right after the selected page, or at the end when there is no selection in
    ''' the list, and it becomes the selection. Example: A, B, C with A selected, scanning X then Y
    ''' gives A, X, Y, B, C. It also marks the popup dirty.
    ''' </summary>
    Private Sub AddScanPage(ByVal LocalFileLocation As String, ByVal LocalThumbnailLocation As String)
        Dim pages = If(ScanPages Is Nothing,
                       New List(Of TwainScanPage)(),
                       ScanPages.ToList())

        Dim newScanPage = New TwainScanPage With {.LocalFileLocation = LocalFileLocation, .LocalThumbnailLocation = LocalThumbnailLocation, .IsEnabled = True}

        ' The Contains test catches a selection that is no longer in the list, which would
        ' otherwise give IndexOf -1 and insert at position 0.
        If SelectedScanPage Is Nothing OrElse
           Not pages.Contains(SelectedScanPage) Then
            pages.Add(newScanPage)
        Else
            Dim newIndex As Integer = pages.IndexOf(SelectedScanPage) + 1
            pages.Insert(newIndex, newScanPage)
        End If

        ScanPages = pages
        SelectedScanPage = newScanPage

        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Maps scanner results to status messages. Failure and ExceptionOccured prefer the manager's
    ''' own text when it isn't blank. Success, and any result not listed, posts nothing.
    ''' </summary>
    Private Sub LogTwainResult(ByVal Result As TwainManager.TwainResult, ByVal LogMessage As String)
        Select Case Result
            Case TwainManager.TwainResult.Failure
                Me.LogMessage(If(String.IsNullOrWhiteSpace(LogMessage),
                              StringTable.Scanner.InformationMessages.TwainFailure,
                              LogMessage))

            Case TwainManager.TwainResult.NoPagesFound
                Me.LogMessage(StringTable.Scanner.InformationMessages.TwainNoPagesFound)

            Case TwainManager.TwainResult.NoPagesScanned
                Me.LogMessage(StringTable.Scanner.InformationMessages.TwainNoPagesScanned)

            Case TwainManager.TwainResult.DeviceOffline
                Me.LogMessage(StringTable.Scanner.InformationMessages.TwainDeviceOffline)

            Case TwainManager.TwainResult.DeviceOutOfMemory
                Me.LogMessage(StringTable.Scanner.InformationMessages.TwainDeviceOutOfMemory)

            Case TwainManager.TwainResult.ExceptionOccured
                Me.LogMessage(If(String.IsNullOrWhiteSpace(LogMessage),
                              StringTable.Scanner.InformationMessages.TwainDeviceExceptionOccured,
                              LogMessage))

        End Select
    End Sub

    ''' <summary>
    ''' A Nothing exception is ignored; otherwise only its Message is posted.
    ''' </summary>
    Private Sub LogMessage(ByVal ex As Exception)
        If ex IsNot Nothing Then
            LogMessage(ex.Message)
        End If
    End Sub

    ''' <summary>
    ''' Posts only non-blank text, and only while the popup is shown. Messages from background work
    ''' that finishes after the popup closes are dropped.
    ''' </summary>
    Private Sub LogMessage(ByVal Result As String)
        If Not String.IsNullOrWhiteSpace(Result) AndAlso ShowPopup Then
            PostStatusMessage(Result)
        End If
    End Sub

#End Region

End Class
