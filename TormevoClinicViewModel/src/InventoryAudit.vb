' Runs an inventory audit page: it exposes commands gated by access checks, validates the page in
' stages, and routes to the visit, invoice, food instrument, calculation, report and close
' screens. Most commands hand the inherited Navigate a save routine, an action and OnLoadPage. The
' save routine picks a validation set that grows with the stage: base fields, then Date1 for the
' second visit, then Date2 for closing. Closing opens a popup whose PopupClosed handler copies the
' completion data back and runs the BP save, which can prompt for violation assessment or for
' closing the investigation. Per-field rules sit in OnPropertyChangedValidate, and the AddingItem
' flag switches the item-entry rules on only while OnAddItem runs.
Imports System.Windows.Input
Imports Tormevo.Framework.UI.CompositeUI.MVVM
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports System.Windows

''' <summary>
''' Page view model for one inventory audit; the data, Save, Load and validation plumbing all come
''' from InventoryAuditVM.
''' </summary>
Public Class InventoryAudit
    Inherits InventoryAuditVM

#Region " Constructor "
    ''' <summary>
    ''' Opens an existing audit by its ID; all loading is left to the base constructor.
    ''' </summary>
    Public Sub New(ByVal InventoryAuditID As Integer)
        MyBase.New(InventoryAuditID)
    End Sub
    ''' <summary>
    ''' Also passes the investigation ID, which later drives RedirectToInvestigation, the violation
    ''' lookup and the summary popup.
    ''' </summary>
    Public Sub New(ByVal InventoryAuditID As Integer, ByVal InvestigationID As Integer)
        MyBase.New(InventoryAuditID, InvestigationID)
    End Sub
    ''' <summary>
    ''' Wraps an existing InventoryAuditVM; construction is delegated to the base.
    ''' </summary>
    Public Sub New(model As InventoryAuditVM)
        MyBase.New(model)
    End Sub
#End Region

#Region " Properties "

    ''' <summary>
    ''' Constant True, so anything bound to it is never disabled by this property.
    ''' </summary>
    Public ReadOnly Property AlwaysEnabled As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Backing field for the vendor communication popup; nothing in this class assigns it.
    ''' </summary>
    Private m_CommunicationIndividualPopup As VendorCommunicationIndividualPopup
    ''' <summary>
    ''' The setter raises change notification on every assignment, even when the same instance is
    ''' set again.
    ''' </summary>
    Public Property CommunicationIndividualPopup As VendorCommunicationIndividualPopup
        Get
            Return m_CommunicationIndividualPopup
        End Get
        Set(value As VendorCommunicationIndividualPopup)
            m_CommunicationIndividualPopup = value
            RaisePropertyChanged("CommunicationIndividualPopup")
        End Set
    End Property
    ''' <summary>
    ''' Holds the close popup created by OnClose; OnCloseConfirm reads the user's choices back from
    ''' it.
    ''' </summary>
    Private m_InventoryAuditClosePopup As InventoryAuditClosePopup
    Public Property InventoryAuditClosePopup As InventoryAuditClosePopup
        Get
            Return m_InventoryAuditClosePopup
        End Get
        Set(ByVal Value As InventoryAuditClosePopup)
            m_InventoryAuditClosePopup = Value
            RaisePropertyChanged("InventoryAuditClosePopup")
        End Set
    End Property

    ''' <summary>
    ''' Derived from CompletedDate: any completed date gives "Closed", and an open audit gives
    ''' Nothing, not an empty string.
    ''' </summary>
    Public ReadOnly Property ProcessStatus As String
        Get
            If CompletedDate.HasValue Then
                Return "Closed"
            Else
                Return Nothing
            End If
        End Get
    End Property

    'Private field for property
    Private m_InvestigationSummaryPopup As InvestigationSummary

    ''' <summary>
    ''' This status will determine if the report generation will be open or not
    ''' </summary>
    ''' <remarks></remarks>
    Public Property InvestigationSummaryPopup As InvestigationSummary
        Get
            Return m_InvestigationSummaryPopup
        End Get
        Set(ByVal value As InvestigationSummary)
            ' ShowInvestigationSummaryPopup assigns this and then raises the notification again
            ' after wiring the popup's handlers.
            m_InvestigationSummaryPopup = value
            RaisePropertyChanged("InvestigationSummaryPopup")
        End Set
    End Property

    ''' <summary>
    ''' Report Resizeable view window
    ''' </summary>
    ''' 
    Private m_ViewReports As InventoryAuditReportsViewPopup
    'Private field view reports
    Public Property PopupReportViewer As InventoryAuditReportsViewPopup
        Get
            Return m_ViewReports
        End Get
        Set(value As InventoryAuditReportsViewPopup)
            ' Raises change notification only when a different instance is assigned; assigning the
            ' current popup again is a no-op.
            If Not (m_ViewReports Is value) Then
                m_ViewReports = value
                Me.RaisePropertyChanged("PopupReportViewer")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Report Generation
    ''' </summary>
    ''' 
    Private m_PopupGenerateReport As InventoryAuditGenerateReportPopUp
    'Private field report generation status
    Public Property PopupReportGeneration As InventoryAuditGenerateReportPopUp
        Get
            Return m_PopupGenerateReport
        End Get
        Set(value As InventoryAuditGenerateReportPopUp)
            ' Same reference check as PopupReportViewer, so OnGenerateReport notifies only because
            ' it always builds a new popup.
            If Not (m_PopupGenerateReport Is value) Then
                m_PopupGenerateReport = value
                Me.RaisePropertyChanged("PopupReportGeneration")
            End If
        End Set
    End Property

#End Region
#Region " Commands "
    ''' <summary>
    ''' Each read builds a new RelayCommand; whether it can execute depends on
    ''' SecurityManager.HasAccess(20031).
    ''' </summary>
    Public ReadOnly Property AddItemCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddItem, Function(ob) SecurityManager.HasAccess(20031))
        End Get
    End Property


    ''' <summary>
    ''' Has no can-execute predicate and ignores its parameter, so scanning is available no matter
    ''' what the access rights are.
    ''' </summary>
    Public ReadOnly Property ScanDocumentCommand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         ScanDocument()
                                     End Sub))
        End Get
    End Property

    ''' Scan documents list : uploaded image list 
    Public ReadOnly Property ScannedDocumentListCommand() As ICommand
        Get
            ' Has no can-execute predicate either; it opens the list of scanned document images.
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         ViewScanDocuments()
                                     End Sub))
        End Get
    End Property

    ''' <summary>
    ''' Gated by update access rather than plain access. OnCloseConfirm also executes it directly,
    ''' which runs that check's target OnBPSave without consulting CanExecute.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnBPSave, Function(ob) SecurityManager.HasUpdateAccess(20031))
        End Get
    End Property

    ''' <summary>
    ''' Passes only a save step and OnBackPage, with no reload, because the page is being left.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePage, AddressOf OnBackPage)
                                     End Sub))
        End Get
    End Property

    ''' <summary>
    ''' Uses the close-level validation, so both visit dates must be present before the invoice
    ''' screen opens.
    ''' </summary>
    Public ReadOnly Property InventoryAuditInvoiceCommand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePageForClose, AddressOf OnInventoryAuditInvoice, AddressOf OnLoadPage)
                                     End Sub, Function(ob) SecurityManager.HasAccess(20033)))
        End Get
    End Property

    ''' <summary>
    ''' Uses the close-level save as well, requiring both visit dates before the food instrument
    ''' screen opens.
    ''' </summary>
    Public ReadOnly Property InventoryAuditFoodInstrumentPopup() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePageForClose, AddressOf OnInventoryAuditFoodInstrument, AddressOf OnLoadPage)
                                     End Sub, Function(ob) SecurityManager.HasAccess(20031)))
        End Get
    End Property

    ''' <summary>
    ''' Uses the lightest validation, because the first visit is the step that produces Date1.
    ''' </summary>
    Public ReadOnly Property FirstAuditEntryCommand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePage, AddressOf OnFirstAuditEntry, AddressOf OnLoadPage)
                                     End Sub, Function(ob) SecurityManager.HasAccess(20032)))
        End Get
    End Property

    ''' <summary>
    ''' Uses the second-audit save, which requires Date1 but not Date2; the second visit is what
    ''' fills Date2.
    ''' </summary>
    Public ReadOnly Property SecondAuditEntryCommand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePageForSecondAudit, AddressOf OnSecondAuditEntry, AddressOf OnLoadPage)
                                     End Sub, Function(ob) SecurityManager.HasAccess(20110)))
        End Get
    End Property


    ''' <summary>
    ''' Closing requires the full set, including both visit dates; the actual close happens in the
    ''' popup opened by OnClose.
    ''' </summary>
    Public ReadOnly Property CloseInventoryAuditCommand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePageForClose, AddressOf OnClose, AddressOf OnLoadPage)
                                     End Sub, Function(ob) SecurityManager.HasAccess(20031)))
        End Get
    End Property

    ''' <summary>
    ''' Uses the same close-level save and access right as the food instrument command.
    ''' </summary>
    Public ReadOnly Property InventoryAuditCalculationResultPopup() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePageForClose, AddressOf OnInventoryAuditCalculationResult, AddressOf OnLoadPage)
                                     End Sub, Function(ob) SecurityManager.HasAccess(20031)))
        End Get
    End Property

    ''' <summary>
    ''' The parameter passed to Execute is the detail row to remove, which OnRemoveItem casts.
    ''' </summary>
    Public ReadOnly Property RemoveItemCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveItem, Function(ob) SecurityManager.HasAccess(20031))
        End Get
    End Property

    ''' <summary>
    ''' Enabled by page state rather than a security right: it is disabled whenever PageIsReadOnly
    ''' is true.
    ''' </summary>
    Public ReadOnly Property ReportGenerateCommand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePageForClose, AddressOf OnGenerateReport, AddressOf OnLoadPage)
                                     End Sub, Function(ob) Not PageIsReadOnly))
        End Get
    End Property

    ''' <summary>
    ''' Enabled by PageIsReadOnly the same way, and it also runs the close-level validation before
    ''' showing the viewer.
    ''' </summary>
    Public ReadOnly Property ViewReportsComand() As ICommand
        Get
            Return (New RelayCommand(Sub(NavigateTo As Object)
                                         Navigate(AddressOf OnSavePageForClose, AddressOf OnViewReports, AddressOf OnLoadPage)
                                     End Sub, Function(ob) Not PageIsReadOnly))
        End Get
    End Property

    ''' <summary>
    ''' Leaves with no save and no validation; OnBackPage clears the dirty flag first.
    ''' </summary>
    Public ReadOnly Property BackCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(NavigateTo As Object)
                                        OnBackPage()
                                    End Sub)
        End Get
    End Property

    ''' <summary>
    ''' When the page is disabled the checks are skipped and True is returned, so a read-only page
    ''' always passes. When it is enabled, old errors are cleared first, so only the three named
    ''' fields decide the result.
    ''' </summary>
    Private Function ValidatePageForSave() As Boolean

        If Me.IsEnabled Then
            ClearAllValidationErrors()
            Return ValidateProperties("SelectedInventoryAuditDataSource", "SelectedInventoryAuditPriceFactorLevel", "SelectedInventoryAuditStatus")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same as ValidatePageForSave plus Date1; for example, a page with all three selections but no
    ''' Date1 fails here and passes the base check.
    ''' </summary>
    Private Function ValidatePageForSecondAudit() As Boolean
        If Me.IsEnabled Then
            ClearAllValidationErrors()
            Return ValidateProperties("SelectedInventoryAuditDataSource", "SelectedInventoryAuditPriceFactorLevel", "SelectedInventoryAuditStatus", "Date1")
        End If
        Return True
    End Function

    ''' <summary>
    ''' The strictest set: both visit dates must have values on top of the three selections.
    ''' </summary>
    Private Function ValidatePageForClose() As Boolean
        If Me.IsEnabled Then
            ClearAllValidationErrors()
            Return ValidateProperties("SelectedInventoryAuditDataSource", "SelectedInventoryAuditPriceFactorLevel", "SelectedInventoryAuditStatus", "Date1", "Date2")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Passed as the reload step in Navigate calls, so the page is refreshed from Load after the
    ''' action.
    ''' </summary>
    Private Sub OnLoadPage()
        Load()
    End Sub

    ''' <summary>
    ''' Saves only when validation passes; otherwise nothing is saved and the validation errors stay
    ''' on the page.
    ''' </summary>
    Private Sub OnSavePage()
        If Me.ValidatePageForSave Then
            Save()
        End If
    End Sub

    ''' <summary>
    ''' Gate used before the second visit, so Date1 must exist before saving.
    ''' </summary>
    Private Sub OnSavePageForSecondAudit()
        If Me.ValidatePageForSecondAudit Then
            Save()
        End If
    End Sub


    ''' <summary>
    ''' Gate used before every close-stage action, so both visit dates must exist before saving.
    ''' </summary>
    Private Sub OnSavePageForClose()
        If Me.ValidatePageForClose Then
            Save()
        End If
    End Sub

    ''' <summary>
    ''' Resets PageIsDirty before leaving so the page is not left marked dirty. The destination
    ''' depends on NavFromInvestigation: back to the investigation, or a generic back navigation.
    ''' </summary>
    Private Sub OnBackPage()
        PageIsDirty = False
        If NavFromInvestigation Then
            Call VendorShell.RedirectToInvestigation(InvestigationID)
        Else
            VendorShell.NavigateBack(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Passes Nothing as the reload step, unlike the other navigation commands.
    ''' </summary>
    Private Sub OnCancelPage(ByVal NavigateTo As Object)
        Navigate(AddressOf OnSavePage, AddressOf OnBackPage, Nothing)
    End Sub

    ''' <summary>
    ''' AddingItem must be True while validating, because the food category, subcategory and product
    ''' rules in OnPropertyChangedValidate only fire under that flag.
    ''' </summary>
    Private Sub OnAddItem(ByVal NavigateTo As Object)
        Try
            AddingItem = True
            ClearAllValidationErrors()

            ' Checks the audit-level selections together with the item inputs. When UPCEntry has
            ' text, the category rules are skipped and the resolved product decides.
            If ValidateProperties("SelectedInventoryAuditDataSource", "SelectedInventoryAuditPriceFactorLevel", "SelectedFoodCategory", "SelectedFoodSubCategory", "SelectedProduct", "UPCEntry") Then
                AddDetail(SelectedFoodCategory, SelectedFoodSubCategory, SelectedProduct)
                'Clears the UPC search so the user can delete the UPC by clicking on minus button from food category.
                ClearUPCSearch()
            End If
        Finally
            ' Resetting in Finally keeps the item rules off afterward, even if AddDetail throws.
            AddingItem = False
        End Try

    End Sub

    Private Sub OnRemoveItem(ByVal Value As Object)

        ' CType throws if the parameter is some other type; Nothing passes through and is handled
        ' below.
        Dim detail = CType(Value, InventoryAuditDetailVM)

        If detail IsNot Nothing Then
            Dim OKToRemove As Boolean = False

            ' A UPC row takes precedence over a subcategory row. A row with neither gets no
            ' prompt, so OKToRemove stays False and nothing is deleted.
            If detail.UPC IsNot Nothing Then
                Dim title As String = StringTable.InventoryAudit.InformationalMessages.RemoveUPCTitle
                ' The prompt is the stored message, then the UPC display text, then a question
                ' mark.
                Dim message As String = StringTable.InventoryAudit.InformationalMessages.RemoveUPC + detail.UPC.UpcDisplay + "?"
                OKToRemove = MessageBoxHelper.Ask(message, title, MessageBoxButton.YesNo) = MessageBoxResult.Yes
            ElseIf detail.FoodSubCategory IsNot Nothing Then
                Dim title As String = StringTable.InventoryAudit.InformationalMessages.RemoveFoodSubCategoryTitle
                Dim message As String = StringTable.InventoryAudit.InformationalMessages.RemoveFoodSubCategory + detail.FoodSubCategory.Description + "?"
                OKToRemove = MessageBoxHelper.Ask(message, title, MessageBoxButton.YesNo) = MessageBoxResult.Yes
            End If

            ' Deletion only follows a Yes answer; No or a dialog without a prompt leaves the row
            ' in place.
            If OKToRemove Then
                DeleteDetail(detail)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Validates again inside the action, because Navigate's save step may have failed without
    ''' stopping the action from running.
    ''' </summary>
    Private Sub OnFirstAuditEntry()

        If ValidatePageForSave() Then
            ' The visit view model receives this instance, so it works on the same audit state
            ' rather than a copy loaded from storage.
            Dim navigationPayload As New NavMgrNavigationPayload() With
            {.View = "InventoryAuditFirstVisit", .ViewModel = New InventoryAuditFirstVisit(Me)}
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(navigationPayload)
        End If

    End Sub

    Private Sub OnSecondAuditEntry()

        ' Same pattern as the first visit, but gated on the second-audit validation so that Date1
        ' is required.
        If ValidatePageForSecondAudit() Then
            Dim navigationPayload As New NavMgrNavigationPayload() With
            {.View = "InventoryAuditSecondVisit", .ViewModel = New InventoryAuditSecondVisit(Me)}
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(navigationPayload)
        End If

    End Sub

    ''' <summary>
    ''' Navigation is published through the event aggregator's NavigationManagerNavigateEvent rather
    ''' than called directly on the shell.
    ''' </summary>
    Private Sub OnInventoryAuditInvoice()
        If ValidatePageForClose() Then
            Dim navigationPayload As New NavMgrNavigationPayload() With
                {.View = "InventoryAuditInvoice", .ViewModel = New InventoryAuditInvoice(Me)}
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(navigationPayload)
        End If
    End Sub

    ''' <summary>
    ''' Same close-level gate and publish pattern as the invoice screen.
    ''' </summary>
    Private Sub OnInventoryAuditFoodInstrument()
        If ValidatePageForClose() Then
            Dim navigationPayload As New NavMgrNavigationPayload() With
                {.View = "InventoryAuditFoodInstrument", .ViewModel = New InventoryAuditFoodInstrument(Me)}
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(navigationPayload)
        End If
    End Sub


    ''' <summary>
    ''' Same close-level gate and publish pattern, pointing at the calculation result screen.
    ''' </summary>
    Private Sub OnInventoryAuditCalculationResult()
        If ValidatePageForClose() Then
            Dim navigationPayload As New NavMgrNavigationPayload() With
                {.View = "InventoryAuditCalculationResult", .ViewModel = New InventoryAuditCalculationResult(Me)}
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(navigationPayload)
        End If
    End Sub

    ''' <summary>
    ''' A new popup is created on each call, so the reference-checked setter always raises change
    ''' notification before ShowPopup is set.
    ''' </summary>
    Private Sub OnGenerateReport()
        If ValidatePageForClose() Then
            PopupReportGeneration = New InventoryAuditGenerateReportPopUp(Me)
            PopupReportGeneration.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as report generation: a fresh viewer, then it is shown.
    ''' </summary>
    Private Sub OnViewReports()
        If ValidatePageForClose() Then
            PopupReportViewer = New InventoryAuditReportsViewPopup(Me)
            PopupReportViewer.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' The handler is attached to the new popup instance each time. When the popup closes,
    ''' OnCloseConfirm applies its values.
    ''' </summary>
    Private Sub OnClose()
        If ValidatePageForClose() Then
            InventoryAuditClosePopup = New InventoryAuditClosePopup(Me)
            AddHandler InventoryAuditClosePopup.PopupClosed, AddressOf OnCloseConfirm
            InventoryAuditClosePopup.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Copies the completion values from the popup into this audit before saving. Because
    ''' CompletedDate is set here, OnBPSave then takes its completed-audit branch.
    ''' </summary>
    Private Sub OnCloseConfirm(navigateTo As Object)

        With InventoryAuditClosePopup

            Me.CompletedDate = .CompletedDate
            ' The completer is always the logged-in user, not a value chosen in the popup.
            Me.CompletedByAppUserID = AppUser.LoggedInUserID

            Me.SelectedInventoryAuditAssessment = .SelectedInventoryAuditAssessment
            Me.CommentThreadID = .CommentThreadID

            'Doesn't need to be in the transaction
            Base.InventoryAuditReports.Add(.SelectedReportDocument)

            'Performs a inventory audit BP save
            BPSaveCommand.Execute(navigateTo)

        End With

    End Sub

    ''' <summary>
    ''' Saves first, then continues only if the page is valid and no longer dirty. If validation
    ''' fails or the save leaves the page dirty, no prompt or redirect happens.
    ''' </summary>
    Private Sub OnBPSave(ByVal navigateTo As Object)

        OnSavePage()

        If IsValid AndAlso Not PageIsDirty Then

            'Trigger violation assessment when completing inventory audit
            If Not CompletedDate.HasValue Then
                ' For an audit not yet completed, a Yes goes straight to violation assessment with
                ' no task cleanup; a No returns to the previous page.
                If AskToAssessViolations() Then
                    VendorShell.RedirectToViolationAssessment(InvestigationID, Base)
                Else
                    OnBackPage()
                End If
            Else

                ' For a completed audit there are three outcomes: a Yes to assessment clears the
                ' pending task and redirects, a Yes to closing closes the investigation, and two
                ' No answers go back.
                If AskToAssessViolations() Then

                    ' The criteria select tasks for the current vendor with WICTaskTypeID 11; the
                    ' same criteria are cleared again in OnCloseInvestigation.
                    Dim criteria As New WICTask()
                    criteria.VendorID = VendorShell.CurrentVendor.ID
                    criteria.WICTaskTypeID = 11

                    'Clear Violation Assessment task if exists
                    WICTask.ClearTask(criteria)

                    VendorShell.RedirectToViolationAssessment(InvestigationID, Base)

                ElseIf AskToCloseInvestigation() Then
                    OnCloseInvestigation()
                Else
                    OnBackPage()
                End If

            End If

        End If

    End Sub

    'Asks the user if they want to close the investigation and redirects to the vendor disqualification screen
    Private Sub OnCloseInvestigation()

        'Call base method to close iag task and user violation task
        Dim criteria As New WICTask()
        ' Clears the vendor's type 11 task before deciding where to go, so the clearing happens on
        ' every path out of this method.
        criteria.VendorID = VendorShell.CurrentVendor.ID
        criteria.WICTaskTypeID = 11

        WICTask.ClearTask(criteria)

        ' Violations are read fresh from the vendor data service by investigation ID, not taken
        ' from this page's state.
        Dim violations As List(Of Model.VendorViolation) = DataServicesFactory.GetVendorDataservice().GetVendorViolationsByInvestigation(InvestigationID)
        If violations.Count > 0 Then
            ' Both disqualification outcomes publish the same view and arguments on
            ' VendorServicesNavigateEvent. Any other outcome, or an empty violation list, shows
            ' the summary popup.
            Select Case Model.VendorViolation.GetNavigationAfterVendorViolationAssessment(violations)
                Case Model.VendorViolation.NavigateAfterVendorViolationAssessment.DisqualificationIllegalCompliance
                    Dim navigatePayload As New NavMgrNavigationPayload() With {.View = "VendorDisqualificationManagement",
                                                                              .ViewModel = New VendorDisqualificationManagement(VendorShell.CurrentVendor.ID, True, InvestigationID)}
                    EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(navigatePayload)
                Case Model.VendorViolation.NavigateAfterVendorViolationAssessment.DisqualificationEBTRetailerBuy
                    Dim navigatePayload As New NavMgrNavigationPayload() With {.View = "VendorDisqualificationManagement",
                                                                             .ViewModel = New VendorDisqualificationManagement(VendorShell.CurrentVendor.ID, True, InvestigationID)}
                    EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(navigatePayload)
                Case Else
                    'No disqualifications -> Change this to vendor id / investigation id payload
                    ShowInvestigationSummaryPopup()
            End Select
        Else
            'No violations -> Show complete inspection popup
            ShowInvestigationSummaryPopup()
        End If

    End Sub

    'Sends user to the investigation summary popup
    Private Sub ShowInvestigationSummaryPopup()
        'Show Investigation Summary popup
        Dim investigation As Investigation = Investigation.GetInvestigation(Me.InvestigationID)

        ' The investigation is reloaded by ID and paired with the current vendor; the third
        ' argument is an empty string.
        Me.InvestigationSummaryPopup = New InvestigationSummary(investigation, VendorShell.CurrentVendor, String.Empty)
        ' Shares this page's message box view model so the popup's prompts use the same host.
        Me.InvestigationSummaryPopup.MessageBoxVM = MessageBoxVM
        ' Marked clean so the popup does not start with unsaved changes pending.
        Me.InvestigationSummaryPopup.PageIsDirty = False
        Me.InvestigationSummaryPopup.ShowPopup = True

        ' Handlers are attached to the new popup each time it is created, so earlier popups keep
        ' their own subscriptions.
        AddHandler Me.InvestigationSummaryPopup.SummaryOKButtonPressed, AddressOf Me.OnInvestigationSummaryPopupOK
        AddHandler Me.InvestigationSummaryPopup.SummaryCancelButtonPressed, AddressOf Me.OnInvestigationSummaryPopupCancel
        RaisePropertyChanged("InvestigationSummaryPopup")
    End Sub

    'If the user completes an inventory audit, WITH violation, and the disposition is "Violation Dsicovered"
    'Following completion, the vendor staff is asked if they want to redirect to Default Violation Choices page
    Private Function AskToAssessViolations() As Boolean
        ' Only an assessment whose AssessmentTypeID is 2 triggers the prompt. A missing
        ' assessment, or any other type, returns False without asking.
        If Me.SelectedInventoryAuditAssessment IsNot Nothing AndAlso Me.SelectedInventoryAuditAssessment.InventoryAuditAssessmentModel.AssessmentTypeID = 2 Then
            Return MessageBoxHelper.Ask(StringTable.VendorViolation.PromptMessages.NavigateToVendorViolationChoices, "Choose Violations", MessageBoxButton.YesNo) = MessageBoxResult.Yes
        End If
        Return False
    End Function

    'If the violations page has been skipped (not user violation tasks currently exist)
    'we are about to close the Investigation, and the vendor is Pending Completion, we ask the user if they want to close the Investigation
    Private Function AskToCloseInvestigation() As Boolean
        ' Any open compliance buy or open inventory audit on the vendor suppresses the prompt and
        ' returns False, so OnBPSave falls back to OnBackPage.
        If VendorShell.CurrentVendor.HasExistingOpenComplianceBuy OrElse VendorShell.CurrentVendor.HasExistingOpenInventoryAudit Then
            Return False
        Else
            Return MessageBoxHelper.Ask(StringTable.VendorViolation.PromptMessages.CloseInvestigation, "Close Investigation", MessageBoxButton.YesNo) = MessageBoxResult.Yes
        End If
    End Function

    'Once the violations have been complete (Default Violation Choices is the last step) this popup appears:
    Private Sub OnInvestigationSummaryPopupOK()
        ' With NotifyVendor set, a communication is built with the final disqualification letter
        ' template and this investigation ID, and it is published as the next view. Otherwise the
        ' shell goes to the vendor folder.
        If Me.InvestigationSummaryPopup.NotifyVendor Then
            'Route to send letter to vendor
            Dim vendorCommunication As VendorCommunication =
                New VendorCommunication(VendorShell.CurrentVendor.ID,
                                        CommunicationTemplateType.FinalDisqualificationLetter,
                                        Nothing, Nothing, Nothing, Nothing, InvestigationID,
                                        Nothing, Nothing, Nothing, Nothing, Nothing)
            Dim navigatePayload As New NavMgrNavigationPayload() With {.View = "VendorCommunication", .ViewModel = vendorCommunication}
            EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(navigatePayload)
        Else
            'Route to vendor folder
            VendorShell.RedirectToFolder(Nothing)
        End If
    End Sub

    'Navigates to the default violation choices screen if the "Cancel" button is selected in the investigation summary popup
    Private Sub OnInvestigationSummaryPopupCancel()
        ' Cancel returns to this investigation rather than to the audit page.
        VendorShell.RedirectToInvestigation(InvestigationID)
    End Sub

    ''' <summary>
    ''' Delegates to the model's duplicate check against the current UPCRows; the result feeds the
    ''' ProductInUse error.
    ''' </summary>
    Private Function CanAddUpcById(ByVal UpcID As Integer) As Boolean
        Return Model.InventoryAudit.CanAddUpcByID(UpcID, UPCRows)
    End Function

    ''' <summary>
    ''' Delegates the check of a category and subcategory pair against UPCRows; used for
    ''' subcategories that are not broadband.
    ''' </summary>
    Private Function CanAddFoodSubCategoryById(ByVal FoodCategoryID As Integer, ByVal FoodSubCategoryID As Integer) As Boolean
        Return Model.InventoryAudit.CanAddFoodSubCategoryByID(FoodCategoryID, FoodSubCategoryID, UPCRows)
    End Function

    ''' <summary>
    ''' Checks the whole category against UPCRows; used when the chosen subcategory is broadband, so
    ''' the category can be added only once.
    ''' </summary>
    Private Function CanAddFoodCategoryById(ByVal FoodCategoryID As Integer) As Boolean
        Return Model.InventoryAudit.CanAddFoodCategoryByID(FoodCategoryID, UPCRows)
    End Function

    ''' <summary>
    ''' Adds an Erratum error for each failing field rule, then always defers to the base so
    ''' inherited validation still runs.
    ''' </summary>
    Protected Overrides Sub OnPropertyChangedValidate(ByVal e As System.ComponentModel.PropertyChangedEventArgs)

        Select Case e.PropertyName

            Case "SelectedInventoryAuditStatus"
                ' A missing status is an error in every context, including the add-item
                ' validation.
                If SelectedInventoryAuditStatus Is Nothing Then
                    AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.SelectedInventoryStauts, MessageType.Erratum)
                End If

            Case "SelectedInventoryAuditDataSource"
                If SelectedInventoryAuditDataSource Is Nothing Then
                    AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.SelectedInventoryAuditDataSource, MessageType.Erratum)
                ElseIf SelectedInventoryAuditDataSource.ID = InventoryAuditDataSource.PriceSurvey Then
                    If PriceSurvey Is Nothing Then
                        AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.NoActivePriceSurvey, MessageType.Erratum)
                    End If
                End If

            Case "SelectedInventoryAuditPriceFactorLevel"
                If SelectedInventoryAuditPriceFactorLevel Is Nothing Then
                    AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.SelectedInventoryAuditPriceFactorLevel, MessageType.Erratum)
                End If

            Case "SelectedFoodCategory"
                ' The category is only required while an item is being added by category, meaning
                ' AddingItem is on and UPCEntry is blank.
                If AddingItem AndAlso String.IsNullOrWhiteSpace(UPCEntry) Then
                    If SelectedFoodCategory Is Nothing Then
                        AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.EmptyFoodCategory, MessageType.Erratum)
                    End If
                End If

            Case "SelectedFoodSubCategory"
                If AddingItem AndAlso String.IsNullOrWhiteSpace(UPCEntry) Then
                    ' Subcategory rules apply only when a category is chosen and no product is
                    ' resolved, so a resolved product skips them.
                    If SelectedFoodCategory IsNot Nothing AndAlso SelectedProduct Is Nothing Then
                        If SelectedFoodSubCategory Is Nothing Then
                            AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.EmptyFoodSubCategory, MessageType.Erratum)
                        ElseIf Not SelectedFoodSubCategory.IsBroadband Then
                            If Not CanAddFoodSubCategoryById(SelectedFoodSubCategory.FoodCategoryID, SelectedFoodSubCategory.ID) Then
                                AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.SubcategoryInUse, MessageType.Erratum)
                            End If
                        ElseIf SelectedFoodSubCategory.IsBroadband Then
                            'User should not be created more than once for a category
                            If Not CanAddFoodCategoryById(SelectedFoodSubCategory.FoodCategoryID) Then
                                AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.BroadbandInUse, MessageType.Erratum)
                            End If
                        End If
                    End If
                End If

            Case "SelectedProduct"
                ' A product that already appears in UPCRows is rejected, but only during an add.
                If AddingItem AndAlso Not SelectedProduct Is Nothing AndAlso Not CanAddUpcById(SelectedProduct.ID) Then
                    AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.ProductInUse, MessageType.Erratum)
                End If

            Case "UPCEntry"
                ' Text in UPCEntry that did not resolve to a SelectedProduct is an error. Blank
                ' text passes, because the category path applies instead.
                If Not String.IsNullOrWhiteSpace(UPCEntry) AndAlso SelectedProduct Is Nothing Then
                    AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.EmptyOrInvalidUPC, MessageType.Erratum)
                End If

            Case "Date1"
                ' Date1 has no value until the first visit is complete; only the second-audit and
                ' close validations name this property.
                If Not Date1.HasValue Then
                    AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.FirstVisitIncomplete, MessageType.Erratum)
                End If

            Case "Date2"
                ' Date2 is checked only by the close-level validation, so it blocks closing,
                ' invoicing, reports and calculations.
                If Not Date2.HasValue Then
                    AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.SecondVisitIncomplete, MessageType.Erratum)
                End If

        End Select

        ' The base call comes last, so its handling runs after this class's errors have been
        ' added.
        MyBase.OnPropertyChangedValidate(e)

    End Sub

#End Region

End Class
