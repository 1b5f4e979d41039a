' Backs two popup windows of the clinic application, one where the user picks an investigation
' action type and one where the user picks which monitoring-visit or survey documents to print,
' plus the document entries that fill the second. Each popup view model builds its choices in a
' private Initialize called from its constructors, exposes Save/Print and Cancel commands, and
' reports the outcome to its owner only through events after setting ShowPopup to False. Cancel
' goes through a confirmation path: when there are unsaved changes a Yes/No/Cancel message box is
' shown, Yes runs the save or print handler, No closes the popup, and Cancel leaves it open. Each
' PrintDocument raises DefaultPrintChecked when its print flag is set, and the print popup listens
' to it so its print button stays enabled only while at least one document is checked.
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports System.Windows.Data
Imports Tormevo.Model
Imports Tormevo.Common.Services.CodedLegacy.SystemServices
Imports Tormevo.Framework.ViewModel.WindowedViewModel
Imports Tormevo.Framework.Validation
Imports Tormevo.Common.Services.WebServices.Edit
Imports Tormevo.Model.Lookup
Imports Tormevo.Common
Imports System.Security.Policy
Imports PdfSharp.Pdf

''' <summary>
''' Interaction logic for the investigation action select popup window.
''' </summary>
Public Class InvestigationActionSelect
    Inherits ViewModelBase

#Region " Data "

    Dim m_Vendor As Tormevo.Model.Vendor
    Dim m_VendorInvestigation As Tormevo.Model.VendorInvestigation
    ''' <summary>
    ''' Filled once by Initialize from the InvestigationActionType enum and kept unsorted; it is the
    ''' store behind ActionTypes.
    ''' </summary>
    Dim m_ActionTypes As New List(Of String)
    Dim m_SelectedActiontype As String
    Dim m_InvestigationID As Integer
    Dim m_ShowPopup As Boolean
    Dim m_VendorID As Integer
    ''' <summary>
    ''' Starts False so the save button stays disabled until a non-blank action type is selected.
    ''' </summary>
    Dim m_SaveEnabled As Boolean = False


#Region " Public Properties "
    Public Property InvestigationID As Integer
        Get
            Return m_InvestigationID
        End Get
        Set(ByVal value As Integer)
            m_InvestigationID = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns a new alphabetically sorted copy on every read, so adding to the returned
    ''' list does not change the stored choices; only the setter replaces them. Neither accessor
    ''' raises PropertyChanged.
    ''' </summary>
    Public Property ActionTypes() As List(Of String)
        Get
            Return m_ActionTypes.OrderBy(Function(x) x).ToList
        End Get
        Set(ByVal value As List(Of String))
            m_ActionTypes = value
        End Set
    End Property

    ''' <summary>
    ''' Setting also drives SaveEnabled: the value is trimmed and a length above zero enables
    ''' saving. For example "  " trims to an empty string and disables it, and Nothing does the same
    ''' because the Visual Basic Trim and Len functions treat it as empty.
    ''' </summary>
    Public Property SelectedActionType As String
        Get
            Return m_SelectedActiontype
        End Get
        Set(ByVal value As String)
            m_SelectedActiontype = value
            If Len(Trim(value)) > 0 Then
                SaveEnabled = True
            Else
                SaveEnabled = False
            End If
            RaisePropertyChanged("SelectedActionType")
        End Set
    End Property

    ''' <summary>
    ''' Initialize replaces the instance passed to the constructor with one rebuilt from the data
    ''' service, so this returns that rebuilt object, not the caller's.
    ''' </summary>
    Public Property VendorInvestigation As Model.VendorInvestigation
        Get
            Return m_VendorInvestigation
        End Get
        Set(ByVal value As Model.VendorInvestigation)
            m_VendorInvestigation = value
        End Set
    End Property
    ''' <summary>
    ''' Both the save and the cancel paths set this to False before raising their events, so the
    ''' owner sees the popup closed when it handles them.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property VendorID As Integer
        Get
            Return m_VendorID
        End Get
        Set(ByVal value As Integer)
            m_VendorID = value
        End Set
    End Property
    ''' <summary>
    ''' Also read by OnCancelCommand to decide whether a confirmation prompt is needed.
    ''' </summary>
    Public Property SaveEnabled As Boolean
        Get
            Return m_SaveEnabled
        End Get
        Set(value As Boolean)
            m_SaveEnabled = value
            RaisePropertyChanged("SaveEnabled")
        End Set
    End Property

#End Region

#Region " Events "

    ''' <summary>
    ''' Event to indicate that the cancel button has been pressed.
    ''' </summary>
    Public Event CancelButtonPressed()
    ''' <summary>
    ''' Event to indicate that the save button has been pressed.
    ''' </summary>
    Public Event SaveButtonPressed()
#End Region

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="VendorInvestigation">The vendor investigation holding the investigation data.</param>
    Public Sub New(ByRef VendorInvestigation As Model.VendorInvestigation)
        ' The ID is copied before Initialize runs because Initialize looks the investigation up by
        ' m_InvestigationID.
        m_VendorInvestigation = VendorInvestigation
        m_InvestigationID = VendorInvestigation.ID
        Me.Initialize()
    End Sub

#End Region

#Region " Commands "

    ''' <summary>
    ''' Save command.
    ''' </summary>
    ''' <value>The save command.</value>
    ''' <returns>An ICommand object that contains the save command.</returns>
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            ' A new RelayCommand wrapping OnSaveCommand is created each time the property is read.
            Return New RelayCommand(AddressOf Me.OnSaveCommand)
        End Get
    End Property


    ''' <summary>
    ''' Cancel command.
    ''' </summary>
    ''' <value>The cancel command.</value>
    ''' <returns>An ICommand object that contains the cancel command.</returns>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancelCommand)
        End Get
    End Property

#End Region

#Region " Command Handlers "

    ''' <summary>
    ''' The prompt is shown only when the page is dirty, not read-only and a non-blank action type
    ''' is selected; in every other case a No answer is simulated so the popup closes without
    ''' asking.
    ''' </summary>
    Private Sub OnCancelCommand(ByVal NavigateTo As Object)
        'If the page is dirty, display a message to the user prompting them to either save before cancelling or cancel without saving.
        If MyBase.PageIsDirty AndAlso Not Me.PageIsReadOnly AndAlso m_SaveEnabled Then
            MyBase.ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", System.Windows.MessageBoxButton.YesNoCancel, System.Windows.MessageBoxImage.Question, AddressOf Me.OnCancelConfirmation, False)
        Else
            Me.OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(System.Windows.MessageBoxResult.No))
        End If
    End Sub

    ''' <summary>
    ''' Handles both the real message box answer and the simulated No. No hides the popup and raises
    ''' CancelButtonPressed; Yes runs the save handler, which closes the popup only if validation
    ''' passes; any other answer, such as Cancel, does nothing and leaves the popup open.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = System.Windows.MessageBoxResult.No Then
            ' Fire the event (no error handling here as no data posted)
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = System.Windows.MessageBoxResult.Yes Then
            OnSaveCommand(Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Save command handler.
    ''' </summary>
    ''' <param name="NavigateTo">The command parameter (not used).</param>
    Private Sub OnSaveCommand(ByVal NavigateTo As Object)
        ' Clear any previous error messages
        MyBase.ClearAllValidationErrors()
        ' Validate the data so far.
        If Me.Validate() Then
            ' On success the error summary is hidden, the popup is closed and SaveButtonPressed
            ' tells the owner a choice was made.
            MyBase.IsValidationErrorSummaryVisible = False
            SelectedActionType = SelectedActionType.Remove(" ")
            ShowPopup = False
            ' Fire the event (no error handling here as no data posted)
            RaiseEvent SaveButtonPressed()
        Else
            ' On failure the summary is shown and the popup stays open so the user can correct the
            ' input.
            MyBase.IsValidationErrorSummaryVisible = True
            ' We make this dirty because of the fact that validation is only run once in delegates such as required field and stringlength usually
            PageIsDirty = True
        End If
    End Sub

#End Region

#Region " Methods "


    ''' <summary>
    ''' Reads the current vendor from VendorShell, reloads the investigation by m_InvestigationID
    ''' through the vendor data service, and copies its ID, vendor, dates, case number, status and
    ''' closing user into a new VendorInvestigation that replaces the constructor's argument. It
    ''' then lists the display strings of the InvestigationActionType values.
    ''' </summary>
    Private Sub Initialize()
        m_VendorID = VendorShell.CurrentVendor.ID
        m_Vendor = VendorShell.CurrentVendor
        Dim _VendorInvestigation As New Model.VendorInvestigation
        ' Precondition: m_InvestigationID must already be set, which the constructor does before
        ' calling here.
        Dim modelInvestigation As Investigation = DataServicesFactory.GetVendorDataservice.GetInvestigation(m_InvestigationID)
        Dim _invest As New Model.VendorInvestigation
        _invest.ID = modelInvestigation.ID
        _invest.VendorID = modelInvestigation.VendorID
        _invest.OpenDate = modelInvestigation.OpenedDate
        _invest.CaseNumber = modelInvestigation.CaseNumber
        _invest.ClosedDate = modelInvestigation.ClosedDate
        _invest.InvestigationStatusID = modelInvestigation.lkInvestigationStatusID
        _invest.ClosedByAppUserID = modelInvestigation.ClosedByAppUserID
        m_VendorInvestigation = _invest

        ' Values come in declared order; ActionTypes sorts their strings for display.
        Dim ActionTypes = [Enum].GetValues(GetType(InvestigationActionType))

        ' An action type whose numeric value is 0 is left out when the investigation's RiskReason
        ' has ID 3; with no RiskReason every value is added.
        For Each ActionType In ActionTypes
            If m_VendorInvestigation.RiskReason IsNot Nothing Then
                If m_VendorInvestigation.RiskReason.ID = 3 Then
                    If CInt(ActionType) = 0 Then
                        Continue For
                    End If
                End If
            End If
            ' The StringValue text, not the enum member, is what ActionTypes exposes.
            m_ActionTypes.Add(CType(ActionType, InvestigationActionType).StringValue)
        Next

    End Sub
    ''' <summary>
    ''' Validates the page.
    ''' </summary>
    ''' <returns>True if validation succeeds; false otherwise.</returns>
    Private Function Validate() As Boolean
        ' Passes only when the base class ValidationErrors collection is empty; it runs no checks
        ' of its own.
        If Me.ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region
End Class
''' <summary>
''' Interaction logic for the monitoring visit document print popup window.
''' </summary>
Public Class MonitoringVisitDocumentPrint
    Inherits ViewModelBase

    Dim m_Vendor As Tormevo.Model.Vendor
    Dim m_PrinterName As String
    ''' <summary>
    ''' Attached to both price survey entries; set by the PriceSurvey constructors or fetched for
    ''' the vendor by the monitoring visit constructor.
    ''' </summary>
    Dim m_PriceSurveyModel As PriceSurvey
    ''' <summary>
    ''' Only the monitoring visit constructor sets this; OnPrintCommand reads its visit type name
    ''' and Initialize attaches it to the visit survey entry.
    ''' </summary>
    Dim m_MonitoringVisit As Model.MonitoringVisit
    Dim m_MinInventoryReq As VendorMinimumInventory
    Dim m_ShowPopup As Boolean
    Dim m_PrintDocumentList As List(Of PrintDocument)
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Created lazily on first read, so Initialize can call Clear before anything was assigned. The
    ''' setter raises PropertyChanged but adding items does not, which is why Initialize raises it
    ''' after filling the list.
    ''' </summary>
    Public Property PrintDocumentList As List(Of PrintDocument)
        Get
            If m_PrintDocumentList Is Nothing Then
                m_PrintDocumentList = New List(Of PrintDocument)
                Return m_PrintDocumentList
            Else
                Return m_PrintDocumentList
            End If
        End Get
        Set(ByVal value As List(Of PrintDocument))
            m_PrintDocumentList = value
            RaisePropertyChanged("PrintDocumentList")
        End Set
    End Property

    ''' <summary>
    ''' Set by every constructor before Initialize, which uses it to choose the listed documents.
    ''' </summary>
    Public Property CurrentDocumentType As PrintDocumentTypes
    Public Property MonitoringVisit As MonitoringVisit
    Dim m_Comments As String
    ''' <summary>
    ''' Any assignment, even of the same text, marks the page dirty, which together with an enabled
    ''' print button makes Cancel ask for confirmation; CommentID behaves the same way.
    ''' </summary>
    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
            Me.PageIsDirty = True
            RaisePropertyChanged("Comments")
        End Set
    End Property

    Dim m_CommentID As Integer?
    Public Property CommentID() As Integer?
        Get
            Return m_CommentID
        End Get
        Set(value As Integer?)
            m_CommentID = value
            Me.PageIsDirty = True
            RaisePropertyChanged("CommentID")
        End Set
    End Property

    Dim m_IsPrintButtonEnabled As Boolean
    ''' <summary>
    ''' Kept in step by OnDefaultPrintChecked: true while at least one listed document has
    ''' DefaultPrint set.
    ''' </summary>
    Public Property IsPrintButtonEnabled() As Boolean
        Get
            Return m_IsPrintButtonEnabled
        End Get
        Set(value As Boolean)
            m_IsPrintButtonEnabled = value
            Me.RaisePropertyChanged("IsPrintButtonEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Passed as is to the PDF builder; only the constructor that takes individuals sets it,
    ''' otherwise it stays Nothing.
    ''' </summary>
    Public Property SelectedIndividuals As List(Of Tormevo.Model.Individual)


#Region " Commands "

    ''' <summary>
    ''' Print command.
    ''' </summary>
    ''' <value>The print command.</value>
    ''' <returns>An ICommand object that contains the print command.</returns>
    Public ReadOnly Property PrintCommand() As ICommand
        Get
            ' A new RelayCommand wrapping OnPrintCommand is created each time the property is
            ' read.
            Return New RelayCommand(AddressOf Me.OnPrintCommand)
        End Get
    End Property


    ''' <summary>
    ''' Cancel command.
    ''' </summary>
    ''' <value>The cancel command.</value>
    ''' <returns>An ICommand object that contains the cancel command.</returns>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancelCommand)
        End Get
    End Property

#End Region

#Region " Command Handlers "

    ''' <summary>
    ''' Prompts only when the page is dirty and at least one document is checked; otherwise a No
    ''' answer is simulated.
    ''' </summary>
    Private Sub OnCancelCommand(ByVal value As Object)

        'If the page is dirty, display a message to the user prompting them to either save before cancelling or cancel without saving.
        If Me.PageIsDirty AndAlso Me.IsPrintButtonEnabled Then
            Me.ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", System.Windows.MessageBoxButton.YesNoCancel, System.Windows.MessageBoxImage.Question, AddressOf Me.CancelConfirmation, False)
        Else
            Me.CancelConfirmation(New MessageBoxButtonPressedEventArgs(System.Windows.MessageBoxResult.No))
        End If
    End Sub

    ''' <summary>
    ''' Event to indicate that the cancel button has been pressed.
    ''' </summary>
    Public Event CancelButtonPressed()

    ''' <summary>
    ''' No clears validation errors and the dirty flag so the instance starts clean if shown again,
    ''' then hides the popup and raises CancelButtonPressed; Yes prints; any other answer leaves the
    ''' popup open.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = System.Windows.MessageBoxResult.No Then
            'Reset the Validation Errors for the next GO
            Me.ClearAllValidationErrors()
            'Reset the Page to Not Dirty.
            Me.PageIsDirty = False
            ' Fire the event (no error handling here as no data posted)
            Me.ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = System.Windows.MessageBoxResult.Yes Then
            Me.OnPrintCommand(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Event to indicate that the print button has been pressed.
    ''' </summary>
    Public Event PrintButtonPressed()

    ''' <summary>
    ''' Builds a PDF from the listed documents, the comments, the selected individuals and the visit
    ''' type name, writes the bytes to an isolated storage file with a .pdf extension and hands that
    ''' path to RawPrinterHelper to open for printing.
    ''' </summary>
    Private Sub OnPrintCommand(ByVal NavigateTo As Object)
        Me.ClearAllValidationErrors()
        'Call Print Method to print the document
        Try
            ' Stays empty for popups without a monitoring visit, such as the price survey one;
            ' each link of the chain is checked for Nothing before the name is read.
            Dim VisitType As String = ""
            If m_MonitoringVisit IsNot Nothing AndAlso m_MonitoringVisit.MonitoringVisitType IsNot Nothing AndAlso m_MonitoringVisit.MonitoringVisitType.Name IsNot Nothing Then
                VisitType = m_MonitoringVisit.MonitoringVisitType.Name
            End If
            Dim PDFAsByteArray = Worksheets.PrintMonitoringVisit(Me.PrintDocumentList, Me.Comments, Me.SelectedIndividuals, VisitType)
            Dim FileCommon As New Framework.FileStorage

            Dim pdfFilePath As String = FileCommon.ImportBytesToIsolatedStorageFile(PDFAsByteArray, ".pdf")
            RawPrinterHelper.OpenToPrintDocument(pdfFilePath)
        Catch ex As Exception
            ' Any failure while building, storing or opening the PDF is logged and shown as a
            ' warning status message instead of propagating.
            ExceptionLog.AddEntry("Printing Error", ex)
            PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, Clinic.ViewModel.Events.StatusMessageTypeEnum.Warning)
        End Try

        ' Runs after the Try block even when printing failed, so the popup always closes, the page
        ' is no longer dirty and PrintButtonPressed is raised in both cases.
        Me.ShowPopup = False
        Me.PageIsDirty = False
        RaiseEvent PrintButtonPressed()

    End Sub


    ''' <summary>
    ''' Used for document types that need no extra data; the inventory survey and out of state
    ''' transfer entries get no AdditionalData.
    ''' </summary>
    Public Sub New(ByVal DocumentType As PrintDocumentTypes)
        Me.CurrentDocumentType = DocumentType
        Initialize()
    End Sub

    Public Sub New(ByVal PriceSurvey As Tormevo.Model.PriceSurvey)
        m_PriceSurveyModel = PriceSurvey
        Me.CurrentDocumentType = PrintDocumentTypes.PriceSurvey
        Initialize()
    End Sub

    ''' <summary>Prints the price survey that price survey screen edits.</summary>
    Public Sub New(ByVal PriceSurvey As PriceSurveyVM)
        ' Delegates to the PriceSurvey model overload using the view model's PriceSurvey property.
        Me.New(PriceSurvey.PriceSurvey)
    End Sub

    ''' <summary>
    ''' Looks up the vendor's current price survey so the two price survey entries can be printed
    ''' alongside the visit survey; VendorID is used only for that lookup.
    ''' </summary>
    Public Sub New(ByVal VendorID As Integer, ByVal MonitoringVisit As Tormevo.Model.MonitoringVisit)
        m_MonitoringVisit = MonitoringVisit
        m_PriceSurveyModel = PriceSurvey.GetCurrentPriceSurvey(VendorID, Nothing)
        Me.CurrentDocumentType = PrintDocumentTypes.MonitoringVisit
        Initialize()
    End Sub

    Public Sub New(ByVal DocumentType As PrintDocumentTypes, ByVal Individuals As IList(Of Tormevo.Model.Individual))
        Me.CurrentDocumentType = DocumentType
        Me.SelectedIndividuals = Individuals
        Initialize()
    End Sub


    ''' <summary>
    ''' Fills PrintDocumentList for CurrentDocumentType. A monitoring visit lists four entries with
    ''' IDs 0, 1, 2 and 5 and only the visit survey checked; a price survey lists IDs 1 and 2 with
    ''' "All" checked; inventory survey and out of state transfer each list one checked entry, IDs 3
    ''' and 4. Any other type leaves the list empty and the print button disabled.
    ''' </summary>
    Private Sub Initialize()
        ' Used to initialize class variables and populate collections for data binding.
        Me.MessageBoxVM = New MessageBoxVM

        Me.PrintDocumentList.Clear()

        Select Case CurrentDocumentType
            Case PrintDocumentTypes.MonitoringVisit
                ' Each entry is passed through DefaultPrintCheckedEventHandler so later checkbox
                ' changes update the print button.
                Dim MonitoringVisitSurveyDocument As PrintDocument = DefaultPrintCheckedEventHandler(New PrintDocument(0, "MonitoringVisitSurvey.txt", "Monitoring Visit Survey", "", "c:\documents", True))
                Dim PriceSurveyDocumentAll As PrintDocument = DefaultPrintCheckedEventHandler(New PrintDocument(1, "PricingSurvey.doc", "Price Survey - All", "", "c:\documents", False))
                Dim PriceSurveyRequiredDocument As PrintDocument = DefaultPrintCheckedEventHandler(New PrintDocument(2, "PricingSurvey.doc", "Price Survey - Required Items Only", "", "c:\documents", False))
                Dim MinInventoryReq As PrintDocument = DefaultPrintCheckedEventHandler(New PrintDocument(5, "MinInventoryRequirements.doc", "WIC Minimum Inventory Requirements", "", "c:\documents", False))
                MinInventoryReq.AdditionalData = m_MinInventoryReq
                PriceSurveyDocumentAll.AdditionalData = m_PriceSurveyModel
                PriceSurveyRequiredDocument.AdditionalData = m_PriceSurveyModel
                MonitoringVisitSurveyDocument.AdditionalData = m_MonitoringVisit
                Me.PrintDocumentList.Add(MonitoringVisitSurveyDocument)
                Me.PrintDocumentList.Add(PriceSurveyDocumentAll)
                Me.PrintDocumentList.Add(PriceSurveyRequiredDocument)
                Me.PrintDocumentList.Add(MinInventoryReq)
            Case PrintDocumentTypes.PriceSurvey
                Dim PriceSurveyDocumentAll As PrintDocument = DefaultPrintCheckedEventHandler(New PrintDocument(1, "PricingSurvey.doc", "Price Survey - All", "", "c:\documents", True))
                Dim PriceSurveyRequiredDocument As PrintDocument = DefaultPrintCheckedEventHandler(New PrintDocument(2, "PricingSurvey.doc", "Price Survey - Required Items Only", "", "c:\documents", False))
                PriceSurveyDocumentAll.AdditionalData = m_PriceSurveyModel
                PriceSurveyRequiredDocument.AdditionalData = m_PriceSurveyModel
                Me.PrintDocumentList.Add(PriceSurveyDocumentAll)
                Me.PrintDocumentList.Add(PriceSurveyRequiredDocument)
            Case PrintDocumentTypes.InventorySurvey
                Me.PrintDocumentList.Add(DefaultPrintCheckedEventHandler(New PrintDocument(3, "InventorySurvey.pdf", "Inventory Survey", "", "c:\documents", True)))
            Case PrintDocumentTypes.OutOfStateTransfer
                Me.PrintDocumentList.Add(DefaultPrintCheckedEventHandler(New PrintDocument(4, "MonitoringVisitSurvey.txt", "Out of State Transfer Document", "", "c:\documents", True)))
        End Select

        RaisePropertyChanged("PrintDocumentList")
        ' Needed because the PrintDocument constructor sets its flag without raising
        ' DefaultPrintChecked, so the initial button state is computed here; for a monitoring
        ' visit the checked visit survey enables it.
        Me.OnDefaultPrintChecked()

    End Sub
    ''' <summary>
    ''' Subscribes OnDefaultPrintChecked to the document's event and returns the same document, so
    ''' it can wrap a constructor call inline.
    ''' </summary>
    Private Function DefaultPrintCheckedEventHandler(DefaultPrintChecked As PrintDocument) As PrintDocument
        AddHandler DefaultPrintChecked.DefaultPrintChecked, AddressOf Me.OnDefaultPrintChecked
        Return DefaultPrintChecked
    End Function
    ''' <summary>
    ''' Enables printing when any listed document has DefaultPrint set; for example, unchecking the
    ''' only checked entry of four leaves none checked and disables the button.
    ''' </summary>
    Private Sub OnDefaultPrintChecked()
        If (Me.PrintDocumentList.Any(Function(_I) _I.DefaultPrint)) Then
            Me.IsPrintButtonEnabled = True
        Else
            Me.IsPrintButtonEnabled = False
        End If
    End Sub

#End Region

End Class

''' <summary>
''' One entry in the print list, with a user-togglable DefaultPrint flag and an untyped
''' AdditionalData payload that carries the model the PDF builder needs.
''' </summary>
Public Class PrintDocument
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised when the default print flag changes.
    ''' </summary>
    Public Event DefaultPrintChecked()

    Dim m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property


    Dim m_FileName As String
    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property

    Dim m_Title As String
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
        End Set
    End Property

    Dim m_CommentsID As Integer?
    Dim m_Comments As String
    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(ByVal value As String)
            m_Comments = value
        End Set
    End Property
    Public Property CommentsID() As Integer?
        Get
            Return m_CommentsID
        End Get
        Set(ByVal value As Integer?)
            m_CommentsID = value
        End Set
    End Property

    Dim m_Path As String
    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal value As String)
            m_Path = value
        End Set
    End Property

    Dim m_DefaultPrint As Boolean
    ''' <summary>
    ''' Setting raises DefaultPrintChecked before PropertyChanged, even when the value is unchanged,
    ''' so the owning popup recomputes its print button before the view sees the new value.
    ''' </summary>
    Public Property DefaultPrint() As Boolean
        Get
            Return m_DefaultPrint
        End Get
        Set(ByVal value As Boolean)
            m_DefaultPrint = value
            RaiseEvent DefaultPrintChecked()
            RaisePropertyChanged("DefaultPrint")
        End Set
    End Property

    Dim m_NotPrintable As Boolean
    Public Property NotPrintable() As Boolean
        Get
            Return m_NotPrintable
        End Get
        Set(ByVal value As Boolean)
            m_NotPrintable = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the print popup to the monitoring visit, price survey or minimum inventory model,
    ''' depending on the entry.
    ''' </summary>
    Public Property AdditionalData() As Object

    Public Sub New()
        ' Default constructor, used for serialization and default instantiation.
    End Sub
    ''' <summary>
    ''' Assigns the fields directly, so a DefaultPrint given here raises no event; owners must read
    ''' the initial flags themselves, as MonitoringVisitDocumentPrint.Initialize does.
    ''' </summary>
    Public Sub New(ByVal iD As Integer, ByVal fileName As String, ByVal title As String, ByVal comments As String, ByVal path As String, ByVal defaultPrint As Boolean)
        m_ID = iD
        m_FileName = fileName
        m_Title = title
        m_Comments = comments
        m_Path = path
        m_DefaultPrint = defaultPrint

    End Sub

    ''' <summary>
    ''' Joins Path and FileName with a forward slash: "c:\documents" and "PricingSurvey.doc" give
    ''' "c:\documents/PricingSurvey.doc". It is declared Overloads rather than Overrides, so it is
    ''' used only when called through a PrintDocument reference; calls through Object get the
    ''' inherited ToString.
    ''' </summary>
    Public Overloads Function ToString() As String
        Return Me.m_Path & "/" & Me.m_FileName
    End Function
End Class
