Partial Public Class ManageCommunicationQueue

#Region "Member Variables"
    ' The merged text and document of the last MailMerge, read by the print, e-mail and text sends.
    Private m_flowstring As String
    ''' <summary>
    ''' Filled by MailMerge together with m_flowstring. OnPreview wraps it in the print preview only
    ''' after MailMerge returns True, so the preview shows the document merged for that
    ''' communication.
    ''' </summary>
    Private m_fd As FlowDocument
    Private m_prntDialog As New PrintDialog

    ''' <summary>
    ''' Counts per way of sending. GetResultMessage reads them and turns each count above zero into
    ''' one line of the result message.
    ''' </summary>
    Private m_SentEmails As Integer
    Private m_SentMails As Integer
    Private m_SentToPhones As Integer

    ''' <summary>
    ''' Reloaded on every Initialize call, unlike the unsent queue, which is fetched only while it
    ''' is not held.
    ''' </summary>
    Private m_AllClinics As List(Of Model.Clinic)
    Private m_AllCommunicationTypes As List(Of Model.CommunicationType)
    Private m_AllFunctionalAreas As List(Of Model.CommunicationFunctionalArea)
    Private m_TemplateTypes As List(Of Model.Lookup.VendorCommunicationTemplateType)

    ' Search filters
    Private m_SelectedStateAgency As Model.StateAgency
    Private m_SelectedTemplateType As Model.Lookup.VendorCommunicationTemplateType
    Private m_SelectedAppointmentType As Model.AppointmentType
    Private m_AppointmentStartDate As Date?
    Private m_AppointmentEndDate As Date?
    Private m_FamilyWicID As String
    Private m_LastName As String
    Private m_IsAppointmentFilter As Boolean
    Private m_IsFamilyFilter As Boolean
    Private m_IsCommunicationMethodFilter As Boolean

    ''' <summary>
    ''' Starts empty and is replaced by the rows built in Initialize. AreaRows splits it into the
    ''' six grids, and OnAttachmentsOK searches it for attachments that queued communications
    ''' already have.
    ''' </summary>
    Private m_MassParticipantCommunications As New ObservableCollection(Of ParticipantCommunication)
    Private m_FilteredMassParticipantCommunications As ObservableCollection(Of ParticipantCommunication)

    ' One grid per functional area; the Filtered lists are what the Complete routines still have to send.
    Private m_AppointmentCommunicationControl As AppointmentCommunicationList
    Private m_FamilyCommunicationControl As FamilyCommunicationList
    Private m_FinanceCommunicationControl As FinanceCommunicationList
    Private m_FoodCommunicationControl As FoodCommunicationList
    Private m_OperationsCommunicationControl As OperationsCommunicationList
    Private m_VendorCommunicationControl As VendorCommunicationList
    ''' <summary>
    ''' Initialize sets these to the very collections the grids hold. A row removed through one of
    ''' them disappears from its grid too, but only until a grid's list property is assigned a new
    ''' collection.
    ''' </summary>
    Private m_FilteredAppointmentCommunications As ObservableCollection(Of ParticipantCommunication)
    Private m_FilteredFamilyCommunications As ObservableCollection(Of ParticipantCommunication)
    Private m_FilteredFinanceCommunications As ObservableCollection(Of ParticipantCommunication)
    Private m_FilteredFoodCommunications As ObservableCollection(Of ParticipantCommunication)
    Private m_FilteredOperationsCommunications As ObservableCollection(Of ParticipantCommunication)
    Private m_FilteredVendorCommunications As ObservableCollection(Of ParticipantCommunication)

    ''' <summary>
    ''' Changed only by SetIsAnyPrintSelected, which also raises the change notification for
    ''' IsAnyPrintSelected.
    ''' </summary>
    Private m_IsAnyPrintSelected As Boolean
    Private m_PrintMailingLabelsYN As String
    Private m_AttachmentVisible As Boolean
    Private m_IsCompleteButtonEnabled As Boolean
    Private m_PrintLabels As PrintLabels
#End Region

    ''' <summary>
    ''' Construction loads and splits the queue at once, so a new screen already has its six grids
    ''' filled.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Read-only, so no setter notifies. Initialize raises the change for all six grid properties
    ''' after it has built them.
    ''' </summary>
    Public ReadOnly Property AppointmentCommunicationControl As AppointmentCommunicationList
        Get
            Return m_AppointmentCommunicationControl
        End Get
    End Property

    Public ReadOnly Property FamilyCommunicationControl As FamilyCommunicationList
        Get
            Return m_FamilyCommunicationControl
        End Get
    End Property

    Public ReadOnly Property FinanceCommunicationControl As FinanceCommunicationList
        Get
            Return m_FinanceCommunicationControl
        End Get
    End Property

    Public ReadOnly Property FoodCommunicationControl As FoodCommunicationList
        Get
            Return m_FoodCommunicationControl
        End Get
    End Property

    Public ReadOnly Property OperationsCommunicationControl As OperationsCommunicationList
        Get
            Return m_OperationsCommunicationControl
        End Get
    End Property

    Public ReadOnly Property VendorCommunicationControl As VendorCommunicationList
        Get
            Return m_VendorCommunicationControl
        End Get
    End Property

    Public Property SelectedTemplateType As Model.Lookup.VendorCommunicationTemplateType
        Get
            Return m_SelectedTemplateType
        End Get
        Set(value As Model.Lookup.VendorCommunicationTemplateType)
            m_SelectedTemplateType = value
            RaisePropertyChanged("SelectedTemplateType")
        End Set
    End Property

    Public Property FilteredMassParticipantCommunications As ObservableCollection(Of ParticipantCommunication)
        Get
            Return m_FilteredMassParticipantCommunications
        End Get
        Set(value As ObservableCollection(Of ParticipantCommunication))
            m_FilteredMassParticipantCommunications = value
            RaisePropertyChanged("FilteredMassParticipantCommunications")
        End Set
    End Property

    Public Property IsAppointmentFilter As Boolean
        Get
            Return m_IsAppointmentFilter
        End Get
        Set(value As Boolean)
            m_IsAppointmentFilter = value
            RaisePropertyChanged("IsAppointmentFilter")
        End Set
    End Property

    Public Property IsFamilyFilter As Boolean
        Get
            Return m_IsFamilyFilter
        End Get
        Set(value As Boolean)
            m_IsFamilyFilter = value
            RaisePropertyChanged("IsFamilyFilter")
        End Set
    End Property

    Public Property IsCommunicationMethodFilter As Boolean
        Get
            Return m_IsCommunicationMethodFilter
        End Get
        Set(value As Boolean)
            m_IsCommunicationMethodFilter = value
            RaisePropertyChanged("IsCommunicationMethodFilter")
        End Set
    End Property

    ''' <summary>
    ''' PreviewCommand's can-execute check reads this value, so setting it to False disables the
    ''' preview.
    ''' </summary>
    Public Property IsPreviewButtonEnabled As Boolean
        Get
            Return m_IsPreviewButtonEnabled
        End Get
        Set(value As Boolean)
            m_IsPreviewButtonEnabled = value
            RaisePropertyChanged("IsPreviewButtonEnabled")
        End Set
    End Property

    ''' <summary>
    ''' AttachmentsCommand's can-execute check reads this value.
    ''' </summary>
    Public Property IsAttachmentsButtonEnabled As Boolean
        Get
            Return m_IsAttachmentsButtonEnabled
        End Get
        Set(value As Boolean)
            m_IsAttachmentsButtonEnabled = value
            RaisePropertyChanged("IsAttachmentsButtonEnabled")
        End Set
    End Property

    Public Property AttachmentVisible As Boolean
        Get
            Return m_AttachmentVisible
        End Get
        Set(value As Boolean)
            m_AttachmentVisible = value
            RaisePropertyChanged("AttachmentVisible")
        End Set
    End Property

    ''' <summary>
    ''' OnEmailClicked sets this to whether any row in any grid is checked, not only rows ticked for
    ''' e-mail.
    ''' </summary>
    Public Property IsCompleteButtonEnabled As Boolean
        Get
            Return m_IsCompleteButtonEnabled
        End Get
        Set(value As Boolean)
            m_IsCompleteButtonEnabled = value
            RaisePropertyChanged("IsCompleteButtonEnabled")
        End Set
    End Property

    ''' <summary>True while any row of any grid is ticked for print; the mailing-label question is shown then.</summary>
    Public ReadOnly Property IsAnyPrintSelected As Boolean
        Get
            Return m_IsAnyPrintSelected
        End Get
    End Property

    ''' <summary>"Yes" or "No": whether mailing labels are printed for the printed communications.</summary>
    Public Property PrintMailingLabelsYN As String
        Get
            Return m_PrintMailingLabelsYN
        End Get
        Set(value As String)
            ' The setter validates rather than notifying directly; Validate raises PropertyChanged
            ' itself once the error state is settled.
            m_PrintMailingLabelsYN = value
            Validate("PrintMailingLabelsYN")
        End Set
    End Property

    Public Property PrintLabels As PrintLabels
        Get
            Return m_PrintLabels
        End Get
        Set(value As PrintLabels)
            m_PrintLabels = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

    ''' <summary>Communications go out from the configured default sender address.</summary>
    Private ReadOnly Property SentByEmailAddress As String
        Get
            ' Read from the configuration on every access, so a changed sender address is used by
            ' the next preview.
            Return Model.SystemConfiguration.Current.DefaultSenderEmailAddress
        End Get
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' (Re)loads the unsent queue when it is not held, applies the search filters and splits the rows
    ''' into one grid per functional area.
    ''' </summary>
    Private Sub Initialize()
        ' These lists are created only while missing, so a repeated Initialize keeps the families
        ' and appointments already gathered.
        If m_AllFamilies Is Nothing Then m_AllFamilies = New List(Of Model.Family)
        If m_AllAppointments Is Nothing Then m_AllAppointments = New List(Of Model.Appointment)
        If m_FamilyIDs Is Nothing Then m_FamilyIDs = New List(Of Integer)
        If m_AppointmentIDs Is Nothing Then m_AppointmentIDs = New List(Of Integer)
        ' The unsent queue is fetched only while none is held. A later Initialize works on the
        ' same queue unless the field has been set back to Nothing.
        If m_CommunicationQueue Is Nothing Then
            m_CommunicationQueue = New ObservableCollection(Of Model.CommunicationQueue)(Model.DataServicesFactory.GetCommonDataService().GetUnsentCommunicationQueue())
        End If

        m_AllClinics = Model.Clinic.GetClinicsFromCache()
        m_TemplateTypes = Model.Configuration.Current.CommunicationTemplateTypes.ToList()
        m_AllFunctionalAreas = Model.CommunicationFunctionalArea.GetAllCommunicationFunctionalAreas()
        ' Each distinct type ID is looked up once. For a queue whose rows have type IDs 3, 3 and
        ' 5, two types are loaded.
        m_AllCommunicationTypes = (From _ID In m_CommunicationQueue.Select(Function(q) q.CommunicationTypeID).Distinct()
                                   Select Model.CommunicationType.GetCommunicationTypeByID(_ID)).ToList()

        ' BuildListOfFamilies runs on the queue before ApplySearchFiltersToQueueList is called.
        ' The participant rows are built last, from the queue as the filter step leaves it.
        BuildListOfFamilies(m_CommunicationQueue)
        ApplySearchFiltersToQueueList(m_CommunicationQueue)
        m_MassParticipantCommunications = BuildParticipantCommunicationList(m_CommunicationQueue)

        ' The With initializers run the list setters. The operations setter raises its
        ' selection-changed event here, but the handlers are attached only below, so no
        ' ProcessSelectedCommunicationChange call happens while the grids are built.
        m_AppointmentCommunicationControl = New AppointmentCommunicationList With {.AppointmentCommunicationsControlList = AreaRows("Appointment")}
        m_FamilyCommunicationControl = New FamilyCommunicationList With {.FamilyCommunicationsControlList = AreaRows("Family")}
        m_FinanceCommunicationControl = New FinanceCommunicationList With {.FinanceCommunicationsControlList = AreaRows("Finance")}
        m_FoodCommunicationControl = New FoodCommunicationList With {.FoodCommunicationsControlList = AreaRows("Food")}
        m_OperationsCommunicationControl = New OperationsCommunicationList With {.OperationsCommunicationsControlList = AreaRows("Operations")}
        m_VendorCommunicationControl = New VendorCommunicationList With {.VendorCommunicationsControlList = AreaRows("Vendor")}
        ' Each handler passes its own grid, so ProcessSelectedCommunicationChange can tell which
        ' of the six grids changed its selection.
        AddHandler m_AppointmentCommunicationControl.AppointmentSelectedFilteredMassParticipantCommunicationsChanged, Sub() ProcessSelectedCommunicationChange(m_AppointmentCommunicationControl)
        AddHandler m_FamilyCommunicationControl.FamilySelectedFilteredMassParticipantCommunicationsChanged, Sub() ProcessSelectedCommunicationChange(m_FamilyCommunicationControl)
        AddHandler m_FinanceCommunicationControl.FinanceSelectedFilteredMassParticipantCommunicationsChanged, Sub() ProcessSelectedCommunicationChange(m_FinanceCommunicationControl)
        AddHandler m_FoodCommunicationControl.FoodSelectedFilteredMassParticipantCommunicationsChanged, Sub() ProcessSelectedCommunicationChange(m_FoodCommunicationControl)
        AddHandler m_OperationsCommunicationControl.OperationsSelectedFilteredMassParticipantCommunicationsChanged, Sub() ProcessSelectedCommunicationChange(m_OperationsCommunicationControl)
        AddHandler m_VendorCommunicationControl.VendorSelectedFilteredMassParticipantCommunicationsChanged, Sub() ProcessSelectedCommunicationChange(m_VendorCommunicationControl)

        m_FilteredAppointmentCommunications = m_AppointmentCommunicationControl.AppointmentCommunicationsControlList
        m_FilteredFamilyCommunications = m_FamilyCommunicationControl.FamilyCommunicationsControlList
        m_FilteredFinanceCommunications = m_FinanceCommunicationControl.FinanceCommunicationsControlList
        m_FilteredFoodCommunications = m_FoodCommunicationControl.FoodCommunicationsControlList
        m_FilteredOperationsCommunications = m_OperationsCommunicationControl.OperationsCommunicationsControlList
        m_FilteredVendorCommunications = m_VendorCommunicationControl.VendorCommunicationsControlList
        ' One call notifies all six grid properties, so bindings pick up the newly built grid
        ' objects.
        RaisePropertyChanged("AppointmentCommunicationControl", "FamilyCommunicationControl", "FinanceCommunicationControl", "FoodCommunicationControl", "OperationsCommunicationControl", "VendorCommunicationControl")
    End Sub

    ''' <summary>The built rows whose communication type belongs to the named functional area.</summary>
    Private Function AreaRows(FunctionalArea As String) As ObservableCollection(Of ParticipantCommunication)
        ' Exact string equality on the area name. A row whose area name matches none of the six
        ' names Initialize asks for lands in no grid.
        Return m_MassParticipantCommunications.Where(Function(p) GetFunctionalAreaName(p) = FunctionalArea).ToObservableCollection()
    End Function

    Private Sub SetIsAnyPrintSelected()
        ' Computed over the checked rows of all grids, so unticking print on one row keeps the
        ' flag set while another row still prints.
        m_IsAnyPrintSelected = GetAllCheckedCommunications().Any(Function(p) p.Print)
        ' The label answer only matters while something prints, so its error goes when nothing does.
        If Not m_IsAnyPrintSelected Then ClearValidationErrors("PrintMailingLabelsYN")
        RaisePropertyChanged("IsAnyPrintSelected")
    End Sub

    ''' <summary>
    ''' Ignores clicked and recomputes from all rows. The signature matches
    ''' ParticipantCommunication.IsPrintClickedEventHandler.
    ''' </summary>
    Private Sub OnPrintClicked(clicked As Boolean)
        SetIsAnyPrintSelected()
    End Sub

    ''' <summary>
    ''' Ignores clicked as well: Complete is enabled whenever at least one row in any grid is
    ''' checked.
    ''' </summary>
    Private Sub OnEmailClicked(clicked As Boolean)
        IsCompleteButtonEnabled = GetAllCheckedCommunications().Any()
    End Sub

    Private Overloads Sub Validate(ByVal PropertyName As String)
        ' Clearing first keeps errors from stacking when the same property is validated again.
        ClearValidationErrors(PropertyName)
        Select Case PropertyName
            Case "PrintMailingLabelsYN"
                ' The answer is required only while something prints. With a print ticked, both
                ' Nothing and any text other than "Yes" or "No" add the error; with nothing
                ' ticked, no error is added.
                If m_IsAnyPrintSelected AndAlso m_PrintMailingLabelsYN <> "Yes" AndAlso m_PrintMailingLabelsYN <> "No" Then
                    AddValidationError("PrintMailingLabelsYN", "Please answer whether mailing labels are printed.", MessageType.Erratum)
                End If
        End Select
        ' Raised after the errors are settled, so bindings re-read both the value and its error
        ' state.
        RaisePropertyChanged(PropertyName)
    End Sub

    ''' <summary>One line per way of sending that sent anything, or the not-sent message.</summary>
    Private Function GetResultMessage() As String
        ' With 3 e-mails, 0 mails and 2 phone sends, the result is two lines joined by a newline.
        ' With all three counts at zero, the not-sent message is returned instead.
        Dim _Lines As New List(Of String)
        If m_SentEmails > 0 Then _Lines.Add(String.Format(StringTable.Vendor.Communication.CommunicationEmailSent, m_SentEmails))
        If m_SentMails > 0 Then _Lines.Add(String.Format(StringTable.Vendor.Communication.CommunicationMailSent, m_SentMails))
        If m_SentToPhones > 0 Then _Lines.Add(String.Format(StringTable.Vendor.Communication.CommunicationPhoneSent, m_SentToPhones))
        If Not _Lines.Any() Then Return StringTable.Vendor.Communication.CommunicationNotSent
        Return String.Join(Environment.NewLine, _Lines)
    End Function
#End Region

    ''' <summary>
    ''' Previews the selected communication: one to be e-mailed (preferred contact 2) in the e-mail
    ''' screen (SendEmailPopup), which can send it; one to be printed as its print preview.
    ''' </summary>
    Public ReadOnly Property PreviewCommand As ICommand
        Get
            ' A new command is built on each read, and its can-execute check reads
            ' IsPreviewButtonEnabled each time it is evaluated.
            Return New RelayCommand(AddressOf OnPreview, Function(_O) IsPreviewButtonEnabled)
        End Get
    End Property

    Private Sub OnPreview(Obj As Object)
        Dim _Communication As ParticipantCommunication = m_SelectedFilteredMassParticipantCommunications
        ' The preferred contact decides the path. E-mail opens the e-mail screen through a
        ' navigation event; any other preference is merged with the print template.
        If _Communication.PreferredID = Model.PreferredMethodOfContact.Email Then
            ' A communication with no family reaches the e-mail screen with Nothing as the
            ' recipient address.
            Dim _Family As Model.Family = GetCommunicationFamily(_Communication)
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "SendEmailPopup",
                .ViewModel = New SendEmailPopup(_Communication.GetCommunicationTemplate(Model.PreferredMethodOfContact.Email), If(_Family Is Nothing, Nothing, _Family.EmailAddress), SentByEmailAddress, _Communication)})
        ElseIf MailMerge(_Communication, _Communication.GetCommunicationTemplate(Model.PreferredMethodOfContact.Print)) Then
            PrintPreview = New PrintPreviewTemplate(m_fd) With {.ShowPopup = True}
            ' PrintPreview is an auto-property that raises nothing itself, so the change is
            ' announced here to open the popup.
            RaisePropertyChanged("PrintPreview")
        End If
    End Sub

    ''' <summary>The print preview of the selected communication.</summary>
    Public Property PrintPreview As PrintPreviewTemplate

    ''' <summary>The attachments of the selected communication to be e-mailed.</summary>
    Public Property QueueAttachments As ManageCommunicationQueueAttachments

    Public ReadOnly Property AttachmentsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAttachments, Function(_O) IsAttachmentsButtonEnabled)
        End Get
    End Property

    Private Sub OnAttachments(Obj As Object)
        ' A new popup is created on each run, and the OK handler is attached to that new instance.
        QueueAttachments = New ManageCommunicationQueueAttachments(m_Attachments) With {.ShowPopup = True}
        AddHandler QueueAttachments.OKButtonPressed, AddressOf OnAttachmentsOK
        RaisePropertyChanged("QueueAttachments")
    End Sub

    ''' <summary>
    ''' The files listed become the selected communication's attachments, e-mailed with it: one a
    ''' queued communication has (the list keeps those of the communications selected before) keeps
    ''' its content, an added file is read from its path.
    ''' </summary>
    Private Sub OnAttachmentsOK(_Attachments As ObservableCollection(Of ManageCommunicationAttachment))
        Dim _Communication As ParticipantCommunication = m_SelectedFilteredMassParticipantCommunications
        ' The attachments of every built row are collected, so a file already attached to any
        ' queued communication can be reused by name.
        Dim _Queued = m_MassParticipantCommunications.SelectMany(Function(_C) _C.Attachments).ToList()
        ' Assigning Attachments raises no notification from ParticipantCommunication. If
        ' ReadAllBytes throws while the list is built, the assignment is not reached and the
        ' earlier attachments stay.
        _Communication.Attachments = New ObservableCollection(Of Model.AttachmentsList)(_Attachments.Select(Function(_A)
            ' Matching uses only the file name. For a listed path ending in a.pdf, any queued
            ' attachment named a.pdf is taken and the file on disk is not read.
            Dim _Name As String = IO.Path.GetFileName(_A.Attachment)
            ' FirstOrDefault returns the first queued match, so that same AttachmentsList object
            ' may then belong to more than one communication.
            Return If(_Queued.FirstOrDefault(Function(_L) _L.Name = _Name),
                      New Model.AttachmentsList With {.Name = _Name, .Content = IO.File.ReadAllBytes(_A.Attachment)})
        End Function))
    End Sub

End Class
