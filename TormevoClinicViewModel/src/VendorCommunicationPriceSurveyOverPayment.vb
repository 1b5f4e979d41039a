' Drives a screen that finds vendors with price-survey overpayments in a date range and sends each
' chosen vendor a letter or email listing the overpaid food instruments. A search loads vendor
' rows and sorts their instruments. It also hooks every instrument's change event, so the selected
' vendor's total follows the ticked rows. Before sending, validation checks templates, mail
' settings and chart-of-accounts setup for each ticked instrument's paid date. Sending builds a
' payload for each vendor and route, renders one merged PDF attachment, saves which instruments
' went out by print or email, and then unticks them.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports Tormevo.Model

Public Class VendorCommunicationPriceSurveyOverPayment

    Inherits ViewModelBase
    Private Const PrintTemplateType As CommunicationTemplateType = CommunicationTemplateType.PriceSurveyOverpayment
    Private Const EmailTemplateType As CommunicationTemplateType = CommunicationTemplateType.PriceSurveyOverpaymentEmail


    Public Sub New()
    End Sub
    ''' <summary>
    ''' Backing value for HelpLink. It is public, so a caller can set it directly without raising a
    ''' change notification.
    ''' </summary>
    Public Property m_HelpLink As String
    ''' <summary>
    ''' Falls back to this page's help entry when nothing has been set. The getter stores that
    ''' default, so later reads return the same string.
    ''' </summary>
    Public Overrides Property HelpLink As String
        Get
            If String.IsNullOrEmpty(m_HelpLink) Then
                m_HelpLink = Help.Price_Survey_Overpayment_Communication
            End If
            Return m_HelpLink
        End Get
        Set(value As String)
            m_HelpLink = value
            RaisePropertyChanged("HelpLink")
        End Set
    End Property


    ''' <summary>
    ''' Raised by each food instrument row hooked in OnSearch. It recomputes the total of the
    ''' currently selected vendor, which need not be the row's own vendor, by summing AmountOverPS
    ''' over its ticked rows and counting missing amounts as zero. Example: ticked rows of 10.00,
    ''' none and 2.50 give 12.50. Any exception is caught and ignored, leaving the previous total in
    ''' place.
    ''' </summary>
    Private Sub FI_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            SelectedVendor.Overpayment = SelectedVendor.FoodInstrumentOverpaymentList.Where(Function(row)
                                                                                                Return row.IsSelected
                                                                                            End Function).Sum(Function(m) m.AmountOverPS.GetValueOrDefault(0))
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Remembered select-all states. OnSearch reads them to pre-mark newly loaded rows.
    ''' </summary>
    Private m_EmailAll As Boolean
    Private m_PrintAll As Boolean
    ''' <summary>
    ''' The page is always editable; assigned values are accepted and discarded.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Ticking applies to each loaded vendor but sets Email only where EmailEnabled allows it, and
    ''' unticking clears Email on all rows. Unlike the search path, the vendor's overpayment amount
    ''' is not checked here. The list change is raised as well so bound rows redraw.
    ''' </summary>
    Public Property EmailAll As Boolean
        Get
            Return m_EmailAll
        End Get
        Set(ByVal value As Boolean)
            m_EmailAll = value
            For Each vpso As VendorPriceSurveyOverpayment In Me.VendorOverpaymentList
                vpso.Email = m_EmailAll AndAlso vpso.EmailEnabled
            Next

            RaisePropertyChanged("EmailAll", "VendorOverpaymentList")
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as EmailAll, applied to the Print flag and gated by PrintEnabled.
    ''' </summary>
    Public Property PrintAll As Boolean
        Get
            Return m_PrintAll
        End Get
        Set(ByVal value As Boolean)
            m_PrintAll = value
            For Each vpso As VendorPriceSurveyOverpayment In Me.VendorOverpaymentList
                vpso.Print = m_PrintAll AndAlso vpso.PrintEnabled
            Next

            RaisePropertyChanged("PrintAll", "VendorOverpaymentList")

        End Set
    End Property

    Private m_FromEmailAddress As String



    ''' <summary>
    ''' Prefers the logged-in user's own address and falls back to the system's configured sender.
    ''' The first non-empty result is cached for the life of this view model. While both sources are
    ''' empty nothing is cached, so each later read looks again.
    ''' </summary>
    Public ReadOnly Property FromEmailAddress As String
        Get
            Dim userEmailAddress As String = If(AppUser.LoggedInUser.Person IsNot Nothing, AppUser.LoggedInUser.Person.EmailAddress, Nothing)
            If m_FromEmailAddress Is Nothing AndAlso (Not String.IsNullOrEmpty(SystemConfiguration.Current.EMailFromAddress) OrElse Not String.IsNullOrEmpty(userEmailAddress)) Then
                If Not String.IsNullOrEmpty(userEmailAddress) Then
                    m_FromEmailAddress = userEmailAddress
                Else
                    m_FromEmailAddress = SystemConfiguration.Current.EMailFromAddress
                End If
            End If

            Return m_FromEmailAddress

        End Get
    End Property
    Private m_PrintTemplate As VendorCommunicationTemplate
    ''' <summary>
    ''' Loaded lazily as the first template of the print type. Validate reports an error when none
    ''' exists, and the setter lets a caller substitute another template.
    ''' </summary>
    Public Property PrintTemplate As VendorCommunicationTemplate
        Get
            If m_PrintTemplate Is Nothing Then
                m_PrintTemplate = Model.VendorCommunication.GetCommunicationTemplatesByType(CommunicationTemplateType.PriceSurveyOverpayment).FirstOrDefault()

            End If

            Return m_PrintTemplate
        End Get
        Set(ByVal value As VendorCommunicationTemplate)
            m_PrintTemplate = value
        End Set
    End Property
    Private m_EmailTemplate As VendorCommunicationTemplate
    ''' <summary>
    ''' Same lazy lookup for the email template type. Validate requires it only when at least one
    ''' vendor is marked for email.
    ''' </summary>
    Public Property EmailTemplate As VendorCommunicationTemplate
        Get
            If m_EmailTemplate Is Nothing Then
                m_EmailTemplate = Model.VendorCommunication.GetCommunicationTemplatesByType(CommunicationTemplateType.PriceSurveyOverpaymentEmail).FirstOrDefault()
            End If

            Return m_EmailTemplate
        End Get
        Set(ByVal value As VendorCommunicationTemplate)
            m_EmailTemplate = value
        End Set
    End Property
    Private m_CheckImagePopupVM As CheckImagePopupVM
    Public Property CheckImagePopupVM As CheckImagePopupVM
        Get
            Return m_CheckImagePopupVM
        End Get
        Set(value As CheckImagePopupVM)
            m_CheckImagePopupVM = value
            RaisePropertyChanged("CheckImagePopupVM")
        End Set
    End Property

    Private m_StartDate As Date?
    Private m_EndDate As Date?

    ''' <summary>
    ''' Each date change re-runs the date check at once, so the start-after-end error appears or
    ''' clears without pressing search. That check also clears every other validation error on the
    ''' page.
    ''' </summary>
    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As Date?)
            m_StartDate = value
            RaisePropertyChanged("StartDate")
            ValidateSearch(True)
        End Set
    End Property
    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As Date?)
            m_EndDate = value
            RaisePropertyChanged("EndDate")
            ValidateSearch(True)
        End Set
    End Property

    Private m_VendorOverpaymentList As List(Of VendorPriceSurveyOverpayment)
    ''' <summary>
    ''' Never returns Nothing, because an empty list is created on first read; the select-all loops
    ''' can therefore run before any search. Replacing the list raises a change notification, but
    ''' edits to rows inside it do not.
    ''' </summary>
    Public Property VendorOverpaymentList As List(Of VendorPriceSurveyOverpayment)
        Get
            If m_VendorOverpaymentList Is Nothing Then
                m_VendorOverpaymentList = New Generic.List(Of VendorPriceSurveyOverpayment)()
            End If
            Return m_VendorOverpaymentList
        End Get
        Set(ByVal value As List(Of VendorPriceSurveyOverpayment))
            m_VendorOverpaymentList = value
            RaisePropertyChanged("VendorOverpaymentList")
        End Set
    End Property

    Private m_SelectedFoodInstrumentOverpayment As FoodInstrumentOverpayment
    ''' <summary>
    ''' Drives CanLinkToCheckCommand, so the link command is disabled while no instrument is
    ''' selected.
    ''' </summary>
    Public Property SelectedFoodInstrumentOverpayment As FoodInstrumentOverpayment
        Get
            Return m_SelectedFoodInstrumentOverpayment

        End Get
        Set(value As FoodInstrumentOverpayment)
            m_SelectedFoodInstrumentOverpayment = value
            RaisePropertyChanged("SelectedFoodInstrumentOverpayment")
        End Set
    End Property

    Private m_SelectedVendor As VendorPriceSurveyOverpayment
    ''' <summary>
    ''' The vendor whose total FI_PropertyChanged maintains and which the preview uses.
    ''' </summary>
    Public Property SelectedVendor As VendorPriceSurveyOverpayment
        Get
            Return m_SelectedVendor
        End Get
        Set(ByVal value As VendorPriceSurveyOverpayment)
            m_SelectedVendor = value
            RaisePropertyChanged("SelectedVendor")
        End Set
    End Property

    ''' <summary>
    ''' Each read creates a new RelayCommand, so a binding gets a fresh instance whenever it
    ''' re-reads the property.
    ''' </summary>
    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property CompleteCommunicationCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCompleteCommunciationCommand)
        End Get
    End Property

    Public ReadOnly Property LinkToCheckCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnLinkToCheck, AddressOf CanLinkToCheckCommand)
        End Get
    End Property

    Public ReadOnly Property PreviewCommunicationCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPreviewCommunicationCommand, AddressOf CanPreViewCommunciationCommand)
        End Get
    End Property

    ''' <summary>
    ''' Preview needs a selected vendor whose current total, as kept by FI_PropertyChanged, is above
    ''' zero. A missing total counts as zero.
    ''' </summary>
    Private Function CanPreViewCommunciationCommand(ByVal param As Object) As Boolean
        Return (Me.SelectedVendor IsNot Nothing AndAlso Me.SelectedVendor.Overpayment.GetValueOrDefault(0) > 0)
    End Function

    Private Function CanLinkToCheckCommand(ByVal param As Object) As Boolean
        Return (Me.SelectedFoodInstrumentOverpayment IsNot Nothing)
    End Function

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnBPCancel)
        End Get
    End Property

    ''' <summary>
    ''' Stops early when the dates fail validation. If loading fails, the list is replaced with an
    ''' empty one before the error is shown, so rows from an earlier search do not remain.
    ''' </summary>
    Private Sub OnSearch(ByVal Value As Object)
        If Not ValidateSearch() Then Return

        Try
            Dim vendorOPList As List(Of VendorPriceSurveyOverpayment) = VendorPriceSurveyOverpayment.GetVendorFoodInstrumentOverpayment(Me.StartDate, Me.EndDate)

            ' When a select-all box is already ticked, new rows are pre-marked only where that
            ' route is enabled and the vendor's overpayment is above zero. A vendor with a zero
            ' total stays unmarked.
            If Me.EmailAll OrElse Me.PrintAll Then
                For Each vpso As VendorPriceSurveyOverpayment In vendorOPList
                    vpso.Email = EmailAll AndAlso vpso.EmailEnabled AndAlso vpso.Overpayment.GetValueOrDefault(0) > 0
                    vpso.Print = PrintAll AndAlso vpso.PrintEnabled AndAlso vpso.Overpayment.GetValueOrDefault(0) > 0
                Next
            End If

            For Each vpso As VendorPriceSurveyOverpayment In vendorOPList
                ' Rows are ordered by serial number for display. Each instrument's PropertyChanged
                ' is hooked so that ticking or unticking it updates SelectedVendor's total.
                vpso.FoodInstrumentOverpaymentList = vpso.FoodInstrumentOverpaymentList.OrderBy(Function(m) m.SerialNumber).ToList

                For Each fiopt As FoodInstrumentOverpayment In vpso.FoodInstrumentOverpaymentList
                    AddHandler fiopt.PropertyChanged, AddressOf FI_PropertyChanged
                Next
            Next

            ' Assigned through the property so the view is notified only after sorting and hooking
            ' are done.
            Me.VendorOverpaymentList = vendorOPList

        Catch ex As Exception
            VendorOverpaymentList = New List(Of VendorPriceSurveyOverpayment)()
            MessageBoxHelper.HandleSearchException(ex)

        End Try


    End Sub

    ''' <summary>
    ''' Each setter re-validates, so clearing the dates also clears the date error. Loaded rows are
    ''' left as they are.
    ''' </summary>
    Private Sub OnClear(ByVal Value As Object)
        Me.StartDate = Nothing
        Me.EndDate = Nothing
    End Sub

    ''' <summary>
    ''' Publishes the shared back-navigation event with no payload.
    ''' </summary>
    Private Sub OnBPCancel(ByVal Value As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Full validation must pass before anything is generated or sent.
    ''' </summary>
    Private Sub OnCompleteCommunciationCommand(ByVal Value As Object)
        If Not Validate() Then Return
        SendCommunications()
    End Sub

    ''' <summary>
    ''' Links to the check only for instruments that have both a paid date and a presentment amount.
    ''' Otherwise the command does nothing.
    ''' </summary>
    Private Sub OnLinkToCheck(ByVal Value As Object)
        If (SelectedFoodInstrumentOverpayment.PaidDate.HasValue AndAlso SelectedFoodInstrumentOverpayment.PresentmentAmount.HasValue) Then
            PreviewHelper.LinkToCheck(SelectedFoodInstrumentOverpayment.GetFoodInstrument())
        End If


    End Sub

    ''' <summary>
    ''' Probes the configured SMTP host and port, passing 1500 as the wait limit to the common data
    ''' service.
    ''' </summary>
    Private Function IsServerAvailable() As Boolean
        Return DataServicesFactory.GetCommonDataservice().IsServerAvailable(SystemConfiguration.Current.SMTPIPaddress, SystemConfiguration.Current.PortNumber, 1500)
    End Function

    ''' <summary>
    ''' Clears every existing validation error first, so errors left by Validate also disappear
    ''' whenever the dates change.
    ''' </summary>
    Private Function ValidateSearch(Optional ByVal DatesOnly As Boolean = False) As Boolean
        ClearAllValidationErrors()

        ' If either date is missing, no error is added. With EndDate empty, the lifted comparison
        ' yields Nothing, which If treats as false. Example: a start after the end adds the error,
        ' while a start date alone adds none.
        If StartDate.IsNotEmpty AndAlso StartDate > EndDate Then

            AddValidationError("StartDate", StringTable.Vendor.Communication.FIStartMustBeBeforeEnd, MessageType.Erratum)
        End If

        ' The summary popup is shown or hidden to match the result.
        If ValidationErrors.Count > 0 Then
            Me.ShowValidationErrorSummaryPopup = True
            Return False
        Else
            Me.ShowValidationErrorSummaryPopup = False
            Return True
        End If

    End Function


    ''' <summary>
    ''' With bTemplateOnly set, as in preview, only the selected vendor and the print template are
    ''' checked. A full check also covers email settings when any vendor is marked for email, and
    ''' then the chart-of-accounts setup.
    ''' </summary>
    Private Function Validate(Optional ByVal bTemplateOnly As Boolean = False) As Boolean
        ClearAllValidationErrors()

        Dim checkedVendor As VendorPriceSurveyOverpayment = Nothing
        If bTemplateOnly Then
            checkedVendor = Me.SelectedVendor
        Else
            ' At least one vendor must be marked for email or print. Only the flags count here,
            ' whatever the vendor's total.
            checkedVendor = Me.VendorOverpaymentList.Where(Function(m) m.Email OrElse m.Print).FirstOrDefault()
        End If

        If (checkedVendor Is Nothing) Then
            AddValidationError("VE", StringTable.Vendor.Communication.NoVendorsSelected, MessageType.Erratum)
        End If

        ' The print template is required on both paths, because previews and printed letters
        ' render it.
        If PrintTemplate Is Nothing Then
            AddValidationError("VE", String.Format(StringTable.Vendor.Communication.TemplateNotFound, StringTable.Vendor.Communication.PriceSurveyOverpaymentTemplate), MessageType.Erratum)
        End If

        Dim emailingVendor As Boolean
        If Not bTemplateOnly Then
            ' Email prerequisites are checked only when some vendor is marked for email.
            emailingVendor = Me.VendorOverpaymentList.Where(Function(m) m.Email).FirstOrDefault() IsNot Nothing
        Else
            emailingVendor = False
        End If
        If emailingVendor Then

            If EmailTemplate Is Nothing Then
                AddValidationError("VE", String.Format(StringTable.Vendor.Communication.TemplateNotFound, StringTable.Vendor.Communication.PriceSurveyOverpaymentEmailTemplate), MessageType.Erratum)
            End If
            ' A blank SMTP address is reported without probing; only a configured address is
            ' tested for reachability.
            If String.IsNullOrWhiteSpace(SystemConfiguration.Current.SMTPIPaddress) Then

                AddValidationError("VE", StringTable.Vendor.Communication.SMTPServerNotConfigured, MessageType.Erratum)
            ElseIf Not IsServerAvailable() Then
                Dim msg As String = String.Format(StringTable.Vendor.Communication.SMTPServerOffline, SystemConfiguration.Current.SMTPIPaddress, SystemConfiguration.Current.PortNumber)
                AddValidationError("VE", msg, MessageType.Erratum)
            End If

            If String.IsNullOrWhiteSpace(Me.FromEmailAddress) Then
                AddValidationError("VE", StringTable.Vendor.Communication.FromEmailNotConfigured, MessageType.Erratum)
            End If

        End If
        ' The chart-of-accounts check adds its errors to the same list before the count below is
        ' read.
        If bTemplateOnly = False Then
            ValidateChartOfAccountsConfig()
        End If
        If ValidationErrors.Count > 0 Then
            Me.ShowValidationErrorSummaryPopup = True
            Return False
        Else
            Me.ShowValidationErrorSummaryPopup = False
            Return True
        End If

    End Function

    ''' <summary>
    ''' Checks that each ticked instrument of each vendor marked for email or print falls in a
    ''' fiscal year with revenue level setup for expense/revenue category 31 or 32. The first pass
    ''' loads level infos for each fiscal year it needs. The second pass checks each instrument
    ''' against those level infos.
    ''' </summary>
    Public Sub ValidateChartOfAccountsConfig()
        Dim vendorList As List(Of VendorPriceSurveyOverpayment) = VendorOverpaymentList.Where(Function(m) m.Email OrElse m.Print).ToList
        Dim fiscalYears As IList(Of FiscalYear) = FiscalYear.GetAllFiscalYears
        Dim levelInfos As List(Of LevelInfo) = New List(Of LevelInfo)
        For Each vendor As VendorPriceSurveyOverpayment In vendorList
            For Each fItem As FoodInstrumentOverpayment In vendor.FoodInstrumentOverpaymentList
                If fItem.IsSelected Then
                    ' A missing paid date becomes the default Date value and is then matched
                    ' against fiscal years like any other date.
                    Dim postingDate As Date = fItem.PaidDate.GetValueOrDefault().Date
                    Dim matchedFiscalYears As List(Of FiscalYear) = fiscalYears.Where(
                    Function(m)
                        ' Both bounds are inclusive, so an instrument paid on a fiscal year's
                        ' first or last day matches that year.
                        Return m.StartDate <= postingDate AndAlso postingDate <= m.EndDate
                    End Function).ToList()

                    For Each fy As FiscalYear In matchedFiscalYears
                        Dim info As LevelInfo = levelInfos.Where(
                        Function(m)
                            Return m.FiscalYearID = fy.ID
                        End Function
                        ).FirstOrDefault()
                        ' A fiscal year is loaded only when no info for its ID is already present,
                        ' so years already represented are not fetched again.
                        If info Is Nothing Then
                            levelInfos.AddRange(LevelInfo.GetRevenueLevelInfos(fy.ID))
                        End If
                    Next
                End If
            Next
        Next

        For Each vendor As VendorPriceSurveyOverpayment In vendorList
            For Each fItem As FoodInstrumentOverpayment In vendor.FoodInstrumentOverpaymentList
                If fItem.IsSelected Then
                    Dim postingDate As Date = fItem.PaidDate.GetValueOrDefault().Date
                    Dim matchedFiscalYears As List(Of FiscalYear) = fiscalYears.Where(
                    Function(m)
                        Return m.StartDate <= postingDate AndAlso postingDate <= m.EndDate
                    End Function).ToList()
                    Dim found As Boolean = False
                    ' An instrument passes when any one of its matching fiscal years has such an
                    ' entry. An instrument with no matching fiscal year fails.
                    For Each fy As FiscalYear In matchedFiscalYears
                        Dim info As LevelInfo = levelInfos.Where(
                        Function(m)
                            Return m.FiscalYearID = fy.ID AndAlso m.ExpenseRevenueCategoryID.IsIn(31, 32)
                        End Function
                        ).FirstOrDefault()
                        If info IsNot Nothing Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        ' The message uses the configured names of categories 31 and 32 and the
                        ' year of the paid date. Example: two instruments paid in the same year
                        ' without setup produce identical text, and therefore one error.
                        Dim message As String = String.Format(StringTable.Vendor.Communication.PriceSurveyOverpaymentChartOfAccountsRequired,
                               (From m In Configuration.Current.ExpenseRevenueCategories Where m.ID = 31 Select m.Name).FirstOrDefault(),
                               (From m In Configuration.Current.ExpenseRevenueCategories Where m.ID = 32 Select m.Name).FirstOrDefault(),
                               postingDate.Year.ToString())

                        ' Errors are compared by their text, so the same message is added only
                        ' once.
                        If ValidationErrors.Where(Function(m) m.Item1 = message).FirstOrDefault Is Nothing Then
                            AddValidationError("VE", message, MessageType.Erratum)
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when the vendor has no ticked instruments, which SendCommunication treats as
    ''' nothing sent. Otherwise the payload gets one attachment, Overpayments.pdf, built by merging
    ''' PDFs in this order: the rendered template (print only), the overpayment table, then check
    ''' images (print only).
    ''' </summary>
    Private Function CreateCommunication(Overpayment As VendorPriceSurveyOverpayment, IsCorporate As Boolean, IsEmail As Boolean) As VendorCommunicationPayload
        Dim vcp As VendorCommunicationPayload = Nothing
        Dim selectedFIs As List(Of FoodInstrumentOverpayment) = Overpayment.FoodInstrumentOverpaymentList.Where(Function(m) m.IsSelected).ToList()
        If selectedFIs.Count > 0 Then
            Using ds As PDFDocumentStream = New PDFDocumentStream()

                vcp = CreatePayload(Overpayment, IsCorporate, IsEmail)

                If (vcp.DeliveryType = CommunicationDeliveryType.Print) Then
                    ' The template is filled from the payload's data dictionary, which includes
                    ' the address block CreatePayload adds for print. An empty or missing result
                    ' is skipped rather than added.
                    Dim pdfBin As Byte() = Model.VendorCommunication.GetPDFFromDocumentGenerationDataService(vcp.Template.Location, vcp.DataDictionary)

                    If (pdfBin IsNot Nothing AndAlso pdfBin.Length > 0) Then
                        ds.AddPDF(pdfBin, Nothing)
                        pdfBin = Nothing
                    End If
                End If

                'Add overpayment communication
                Using fiStream As PDFDocumentStream = New PDFDocumentStream()
                    ' The table lists only the ticked instruments, in the serial-number order set
                    ' by the search.
                    fiStream.Add(New PDFPriceSurveyOverpaymentTable(selectedFIs))
                    fiStream.Close() 'This does nothing on a PDFStream; however, it does matter with respect to CSVStream
                    ds.AddPDF(fiStream.ToArray(), Nothing)
                End Using

                If (vcp.DeliveryType = CommunicationDeliveryType.Print) Then
                    For Each fiop As FoodInstrumentOverpayment In selectedFIs

                        ' A check page is added only when both images of the pair are returned.
                        ' Instruments without images are left out without notice.
                        Dim checkImages As Tuple(Of Byte(), Byte()) = FoodInstrumentDetail.GetCheckImage(fiop.GetFoodInstrument())
                        If (checkImages IsNot Nothing AndAlso checkImages.Item1 IsNot Nothing AndAlso checkImages.Item2 IsNot Nothing) Then
                            Using checksds = New PDFDocumentStream()
                                checksds.Add(New PDFRedeemedCheckPreviewTable(checkImages.Item1, checkImages.Item2))
                                checksds.Close()
                                ds.AddPDF(checksds.ToArray(), Nothing)
                            End Using
                        End If
                    Next
                End If

                ' The merged document's bytes are stored under the fixed file name, and the Using
                ' block then disposes the stream.
                ds.Close()
                vcp.Attachments.Add("Overpayments.pdf", ds.ToArray())
            End Using
        End If
        Return vcp
    End Function

    ''' <summary>
    ''' Preview always builds a print payload (IsEmail is False), so the rendered template and check
    ''' images appear even for vendors who would be emailed. Bit 1 of the vendor's communication
    ''' preference chooses the corporate parent's name and address. Example: preference 3 previews
    ''' for the parent, while 2 or no preference previews for the vendor itself.
    ''' </summary>
    Public Sub OnPreviewCommunicationCommand(ByVal param As Object)
        If Not Validate(True) Then Return

        Dim vcp As VendorCommunicationPayload = Nothing
        Try
            Dim isCorporateVendor As Boolean = (SelectedVendor.Vendor.ctCommunicationPreferenceID.GetValueOrDefault() And 1) <> 0
            vcp = CreateCommunication(SelectedVendor, isCorporateVendor, False)
        Catch ex As Exception
            vcp = Nothing
            ' Generation errors are logged and posted as a warning instead of propagating out of
            ' the command.
            LogCommunicationException(SelectedVendor, (SelectedVendor.Vendor.ctCommunicationPreferenceID.GetValueOrDefault() And 1) <> 0, False, True, ex)
        End Try

        If vcp IsNot Nothing AndAlso vcp.Attachments.Count > 0 Then
            ' Opens the single merged attachment as a PDF file.
            PreviewHelper.PreviewFile(vcp.Attachments.Values(0), ".pdf")
        End If

    End Sub
    ''' <summary>
    ''' Sends to every vendor marked for email or print whose total is above zero. It then saves
    ''' which ticked instruments went out by each route, and finally marks those instruments in the
    ''' grid and unticks them.
    ''' </summary>
    Private Sub SendCommunications()
        Dim EmailSuccessItemIDs As List(Of Integer) = New Generic.List(Of Integer)
        Dim PrintSuccessItemIDs As List(Of Integer) = New Generic.List(Of Integer)
        Dim vendorList As List(Of VendorPriceSurveyOverpayment) = VendorOverpaymentList.Where(Function(m) (m.Email OrElse m.Print) AndAlso m.Overpayment.GetValueOrDefault(0) > 0).ToList()
        For Each item As VendorPriceSurveyOverpayment In vendorList

            Dim vendorCommPref As Integer
            Dim AllItems As List(Of Integer)

            ' This vendor's ticked instrument IDs are credited to a route only after a send on
            ' that route succeeds.
            AllItems = (From i In item.FoodInstrumentOverpaymentList Where i.IsSelected Select i.ID).ToList()

            vendorCommPref = item.Vendor.ctCommunicationPreferenceID.GetValueOrDefault(0)

            ' A missing or zero preference is treated as 2, which is the vendor-only route. Bit 1
            ' sends to the corporate parent and bit 2 to the vendor. Preference 3 runs both
            ' blocks, so one vendor can receive two communications.
            vendorCommPref = If(vendorCommPref = 0, 2, vendorCommPref)

            If (vendorCommPref And 1) <> 0 Then
                ' Email goes to the parent only when it has an address. If Email is ticked without
                ' an address and Print is not, a printed letter is made instead and counted as
                ' printed. If Print is also ticked, the Print block below handles it, so only one
                ' letter is produced.
                If item.Email AndAlso Not String.IsNullOrWhiteSpace(item.Vendor.ParentEmailAddress) Then
                    If SendCommunication(item, True, True) Then
                        EmailSuccessItemIDs.MergeRange(AllItems)
                    End If
                ElseIf item.Email AndAlso Not item.Print Then
                    If SendCommunication(item, True, False) Then
                        PrintSuccessItemIDs.MergeRange(AllItems)
                    End If
                End If
                If item.Print Then
                    If SendCommunication(item, True, False) Then
                        PrintSuccessItemIDs.MergeRange(AllItems)
                    End If
                End If
            End If


            If (vendorCommPref And 2) <> 0 Then
                ' Same routing as the parent block, using the vendor's contact email address.
                If item.Email AndAlso Not String.IsNullOrWhiteSpace(item.Vendor.ContactEmailAddress) Then
                    If SendCommunication(item, False, True) Then
                        EmailSuccessItemIDs.MergeRange(AllItems)
                    End If
                ElseIf item.Email AndAlso Not item.Print Then
                    If SendCommunication(item, False, False) Then
                        PrintSuccessItemIDs.MergeRange(AllItems)
                    End If
                End If
                If item.Print Then
                    If SendCommunication(item, False, False) Then
                        PrintSuccessItemIDs.MergeRange(AllItems)
                    End If
                End If

            End If


        Next

        ' A missing user or agency is recorded as 0.
        Dim appUserID As Integer? = If(AppUser.LoggedInUser IsNot Nothing, AppUser.LoggedInUser.ID, 0)
        Dim appAgencyID As Integer? = If(AppUser.SelectedStateAgency IsNot Nothing, AppUser.SelectedStateAgency.ID, 0)
        ' Holds the amount saved with each instrument's communication record. If an ID appears
        ' again, the first entry is kept.
        Dim ItemAmount As New Dictionary(Of Integer, Decimal?)

        For Each item As VendorPriceSurveyOverpayment In vendorList

            For Each mItem As FoodInstrumentOverpayment In item.FoodInstrumentOverpaymentList
                If mItem.IsSelected AndAlso (PrintSuccessItemIDs.Contains(mItem.ID) OrElse EmailSuccessItemIDs.Contains(mItem.ID)) Then
                    If Not ItemAmount.ContainsKey(mItem.ID) Then
                        ItemAmount.Add(mItem.ID, mItem.AmountOverPS)
                    End If
                End If
            Next
        Next


        ' Only instruments that succeeded on at least one route are passed. Failed ones stay
        ' ticked, so they can be sent again.
        FoodInstrumentOverpaymentComm.SaveFoodInstrumentsCommunication(appUserID, appAgencyID, PrintSuccessItemIDs, EmailSuccessItemIDs, ItemAmount)

        For Each item As VendorPriceSurveyOverpayment In vendorList
            For Each mItem As FoodInstrumentOverpayment In item.FoodInstrumentOverpaymentList
                If mItem.IsSelected AndAlso (PrintSuccessItemIDs.Contains(mItem.ID) OrElse EmailSuccessItemIDs.Contains(mItem.ID)) Then
                    ' Both flags are set when an instrument went out by both routes.
                    mItem.CommunicationSent = PrintSuccessItemIDs.Contains(mItem.ID)
                    mItem.EmailSent = EmailSuccessItemIDs.Contains(mItem.ID)
                    mItem.IsSelected = False
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns True only when the payload was built and its communication type sent it. Build
    ''' failures are logged as generation errors, and send failures as email or print errors. A
    ''' vendor with no ticked instruments yields no payload and returns False without logging.
    ''' </summary>
    Private Function SendCommunication(_Item As VendorPriceSurveyOverpayment, IsCorporate As Boolean, IsEmail As Boolean) As Boolean
        Dim vcp As VendorCommunicationPayload = Nothing
        Try
            vcp = CreateCommunication(_Item, IsCorporate, IsEmail)
        Catch ex As Exception
            LogCommunicationException(_Item, IsCorporate, IsEmail, True, ex)
        End Try

        Try
            If vcp IsNot Nothing Then
                vcp.CommunicationType.SendCommunication(vcp)
                Me.PostStatusMessage(String.Format("Communication was sent to vendor {0}", vcp.Name), Events.StatusMessageTypeEnum.Informational)
                Return True
            End If
        Catch ex As Exception
            LogCommunicationException(_Item, IsCorporate, IsEmail, False, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Picks one of three messages: a generation error, an email error that includes the target
    ''' address, or a print error. Both the log write and the status post are wrapped, so a failure
    ''' while reporting does not replace the original error.
    ''' </summary>
    Private Sub LogCommunicationException(_Item As VendorPriceSurveyOverpayment, IsCorporate As Boolean, IsEmail As Boolean, WasGenerating As Boolean, ex As Exception)
        Dim MyMessage As String = String.Empty
        Dim vendorType As String = If(IsCorporate, "Corporate Parent", "Vendor")
        Dim templateType As String = If(IsEmail, StringTable.Vendor.Communication.PriceSurveyOverpaymentEmailTemplate, StringTable.Vendor.Communication.PriceSurveyOverpaymentTemplate)
        Dim address As String = If(IsCorporate, _Item.Vendor.ParentEmailAddress, _Item.Vendor.ContactEmailAddress)
        Dim id As String = _Item.Vendor.WicID

        If WasGenerating Then
            MyMessage = String.Format(StringTable.Vendor.Communication.CommunicationGenerationError, vendorType, templateType, id)
        ElseIf IsEmail Then
            MyMessage = String.Format(StringTable.Vendor.Communication.CommunicationEmailError, vendorType, templateType, address, id)
        Else
            MyMessage = String.Format(StringTable.Vendor.Communication.CommunicationPrintError, vendorType, templateType, id)
        End If

        Try
            Tormevo.Logging.ExceptionLog.AddEntry(MyMessage, ex)
        Catch
            'Transaction exceptions below are what we are expecting here.
            'We will be notified about this in the UI below anyway.
        End Try

        Try
            Me.PostStatusMessage(MyMessage & " " & ex.Message, Events.StatusMessageTypeEnum.Warning)
        Catch
            'Exceptions raised here is that the error creating this view.
            'These don't need to be logged further, as they are notifying us about the underlying issue.
        End Try

    End Sub

    ''' <summary>
    ''' Fills the common payload fields, then chooses the route. Email goes to the parent only when
    ''' IsCorporate is set and a parent address exists. Otherwise any contact address is used, even
    ''' for a corporate request, and with neither address the payload falls back to print.
    ''' </summary>
    Private Function CreatePayload(_VendorPriceSurvey As VendorPriceSurveyOverpayment, IsCorporate As Boolean, IsEmail As Boolean) As VendorCommunicationPayload
        Dim selectedFIs As List(Of FoodInstrumentOverpayment) = _VendorPriceSurvey.FoodInstrumentOverpaymentList.Where(Function(o) o.IsSelected).ToList()
        ' The nullable Sum ignores missing amounts, and an empty selection sums to 0. Math.Round
        ' uses banker's rounding here: 12.345 plus 0.50 is 12.845, which rounds to 12.84.
        Dim overPaymentAmount As Decimal = Math.Round(selectedFIs.Sum(Function(o) o.AmountOverPS).Value, 2)
        Dim CCMapping As Dictionary(Of String, String) = New Dictionary(Of String, String)

        ' The overpayment amount is the only optional argument given. The factory's values are
        ' copied into CCMapping, which becomes the template's data dictionary.
        CommunicationDataDictionaryFactory.GetDataDictionary(CommunicationTemplateType.PriceSurveyOverpayment, _VendorPriceSurvey.Vendor.ID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, overPaymentAmount).PopulateValues(CCMapping)
        Dim ret As New VendorCommunicationPayload()
        ret.DataDictionary = CCMapping
        ret.VendorID = _VendorPriceSurvey.Vendor.ID
        ret.WicID = _VendorPriceSurvey.Vendor.WicID
        ret.Status = _VendorPriceSurvey.Vendor.StatusDisplay
        ret.FromEmailAddress = FromEmailAddress
        ret.Subject = StringTable.Vendor.Communication.PriceSurveyOverpaymentTemplate
        'Set the email or print
        If IsEmail Then
            If IsCorporate AndAlso Not String.IsNullOrWhiteSpace(_VendorPriceSurvey.Vendor.ParentEmailAddress) Then
                ret.CommunicationType = New EmailVendorCommunicationType()
                ret.DeliveryType = CommunicationDeliveryType.Email
                ret.Address = _VendorPriceSurvey.Vendor.ParentEmailAddress
                ret.Template = EmailTemplate
            ElseIf Not String.IsNullOrWhiteSpace(_VendorPriceSurvey.Vendor.ContactEmailAddress) Then
                ret.CommunicationType = New EmailVendorCommunicationType()
                ret.DeliveryType = CommunicationDeliveryType.Email
                ret.Address = _VendorPriceSurvey.Vendor.ContactEmailAddress
                ret.Template = EmailTemplate
            Else
                ret.CommunicationType = New PrintVendorCommunicationType()
                ret.DeliveryType = CommunicationDeliveryType.Print
                ret.Template = PrintTemplate
            End If
        Else
            ret.CommunicationType = New PrintVendorCommunicationType()
            ret.DeliveryType = CommunicationDeliveryType.Print
            ret.Template = PrintTemplate
        End If
        ' Printed letters carry the recipient's name and a multi-line postal address. The address
        ' is also written into the dictionary under the address block key, replacing any value the
        ' factory put there.
        If ret.DeliveryType = CommunicationDeliveryType.Print Then
            If IsCorporate Then
                ret.Address = GetPrintVendorParentAddress(_VendorPriceSurvey)
                ret.Name = _VendorPriceSurvey.Vendor.Parent
            Else
                ret.Address = GetPrintVendorAddress(_VendorPriceSurvey)
                ret.Name = _VendorPriceSurvey.Vendor.Name
            End If
            ''Insert in CC Mapping
            If ret.DataDictionary.ContainsKey("<ADDRESS_BLOCK>") Then
                ret.DataDictionary.Remove("<ADDRESS_BLOCK>")
            End If
            ret.DataDictionary.Add("<ADDRESS_BLOCK>", ret.Address)
        End If

        Return ret
    End Function

    Private Function GetPrintVendorAddress(_VendorPriceSurvey As VendorPriceSurveyOverpayment) As String
        ' Builds the name, the first address line, the second line only when it is non-empty, and
        ' then city, state and ZIP on one line, joined by CR LF. Without a second line, the block
        ' has three lines.
        Dim vendorAddress = _VendorPriceSurvey.Vendor.Name & vbCrLf
        vendorAddress += _VendorPriceSurvey.Vendor.MailingAddress1 & vbCrLf
        If _VendorPriceSurvey.Vendor.MailingAddress2 IsNot Nothing Then
            If _VendorPriceSurvey.Vendor.MailingAddress2.Length > 0 Then
                vendorAddress += _VendorPriceSurvey.Vendor.MailingAddress2 & vbCrLf
            End If
        End If
        vendorAddress += _VendorPriceSurvey.Vendor.MailingCity & ", " & _VendorPriceSurvey.Vendor.MailingStateAbbreviation & " " & _VendorPriceSurvey.Vendor.MailingZipCode
        Return vendorAddress
    End Function
    ''' <summary>
    ''' Same layout, using the parent's name and address fields.
    ''' </summary>
    Private Function GetPrintVendorParentAddress(_VendorPriceSurvey As VendorPriceSurveyOverpayment) As String
        Dim vendorAddress = _VendorPriceSurvey.Vendor.Parent & vbCrLf
        vendorAddress += _VendorPriceSurvey.Vendor.ParentAddress1 & vbCrLf
        If _VendorPriceSurvey.Vendor.ParentAddress2 IsNot Nothing Then
            If _VendorPriceSurvey.Vendor.ParentAddress2.Length > 0 Then
                vendorAddress += _VendorPriceSurvey.Vendor.ParentAddress2 & vbCrLf
            End If
        End If
        vendorAddress += _VendorPriceSurvey.Vendor.ParentCity & ", " & _VendorPriceSurvey.Vendor.ParentMailingStateAbbreviation & " " & _VendorPriceSurvey.Vendor.ParentZipCode
        Return vendorAddress
    End Function
End Class
