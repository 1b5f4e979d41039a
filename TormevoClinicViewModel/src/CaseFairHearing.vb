' Backs the screen for editing one fair hearing on a case file. The constructor that takes a model
' copies a stored hearing into bindable properties. The user edits ruling officer, hearing date,
' location and sanction status, and BPSaveCommand runs OnSave, which validates, saves the comment
' thread and then the hearing, and keeps the ID that comes back. When IsFileOpen is set, a Yes/No
' prompt follows a successful save; its answer reaches OnSendNotification, which may queue a
' letter and then navigates back to the case file. BPCancelCommand goes back to the case file
' without saving, and ModifySanction builds a CaseSanction view model from a freshly loaded case
' file and publishes it for navigation. Neither constructor fills the case-file display fields
' such as number, dates, subject and family; the caller sets them.
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Utility.Events
Imports Tormevo.Service
Imports Tormevo.Common.Extensions.Strings
Imports Tormevo.Utility

Public Class CaseFairHearing

    Inherits ViewModelBase
    Public Event SaveButtonPressed()
    Public Property AuditDetailsVM As AuditDetails
    ''' <summary>
    ''' OnModifySanction reads CaseSanctions and CaseInvestigations from this case file, so it must
    ''' be set before that method runs. Setting it raises no change notification.
    ''' </summary>
    Dim m_CaseFile As Model.CaseFile
    Public Property CaseFile() As Model.CaseFile
        Get
            Return m_CaseFile
        End Get
        Set
            m_CaseFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves m_CaseFairHearing and AuditDetailsVM as Nothing and ID at zero. OnSave therefore
    ''' reports a creation, and ThreadedCommentsVM starts a new empty thread.
    ''' </summary>
    Public Sub New()
        m_SanctionStatuses = ConfigurationVM.SanctionStatuses
    End Sub

    Public Sub New(ByVal _CaseFairHearing As Model.CaseFairHearing)
        CaseFileID = _CaseFairHearing.CaseFileID
        m_CaseFairHearing = _CaseFairHearing
        m_SanctionStatuses = ConfigurationVM.SanctionStatuses

        ' Single throws unless exactly one configured status has the stored ID, so a status ID
        ' that is absent from ConfigurationVM.SanctionStatuses stops construction. When no ID is
        ' stored, SanctionStatus stays Nothing.
        If _CaseFairHearing.lkSanctionStatusID.HasValue Then
            m_SanctionStatus = (From _Item In ConfigurationVM.SanctionStatuses
                               Where _Item.ID = _CaseFairHearing.lkSanctionStatusID).Single
        End If

        ' These three assignments go through the setters, and each setter sets PageIsDirty to
        ' True. That is why PageIsDirty is reset to False after all of them, so a freshly loaded
        ' record is not reported as edited.
        RulingOfficer = _CaseFairHearing.RulingOfficer
        HearingDate = _CaseFairHearing.HearingDate
        HearingLocation = _CaseFairHearing.Location

        ' The field is assigned directly, so no ID change notification is raised. A nonzero value
        ' here makes OnSave post the updated message instead of the created message.
        m_ID = _CaseFairHearing.ID

        PageIsDirty = False
        ' Reads the audit stamps from m_CaseFairHearing, so it must run after that field is
        ' assigned above.
        InitializeAuditDetails()
    End Sub

    ''' <summary>
    ''' Nothing in this class sets these three flags; callers fill them for display, and each setter
    ''' raises its own change notification.
    ''' </summary>
    Dim m_HasInvestigation As Boolean
    Public Property HasInvestigation() As Boolean
        Get
            Return m_HasInvestigation
        End Get
        Set
            m_HasInvestigation = Value
            RaisePropertyChanged("HasInvestigation")
        End Set
    End Property
    Dim m_HasSanction As Boolean
    Public Property HasSanction() As Boolean
        Get
            Return m_HasSanction
        End Get
        Set
            m_HasSanction = Value
            RaisePropertyChanged("HasSanction")
        End Set
    End Property
    Dim m_HasAppeal As Boolean
    Public Property HasAppeal() As Boolean
        Get
            Return m_HasAppeal
        End Get
        Set
            m_HasAppeal = Value
            RaisePropertyChanged("HasAppeal")
        End Set
    End Property
    Dim m_CaseFairHearing As Model.CaseFairHearing
    ''' <summary>
    ''' Raises no change notification. OnSave reads it to decide whether to offer the notification
    ''' prompt after saving.
    ''' </summary>
    Dim m_IsFileOpen As Boolean
    Public Property IsFileOpen() As Boolean
        Get
            Return m_IsFileOpen
        End Get
        Set(ByVal value As Boolean)
            m_IsFileOpen = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as False and raises no change notification when set.
    ''' </summary>
    Dim m_EnableSanctionAction As Boolean = False
    Public Property EnableSanctionAction() As Boolean
        Get
            Return m_EnableSanctionAction
        End Get
        Set(ByVal value As Boolean)
            m_EnableSanctionAction = value
        End Set
    End Property

    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Private m_CaseFileID As Integer
    Public Property CaseFileID() As Integer
        Get
            Return m_CaseFileID
        End Get
        Set(ByVal value As Integer)
            m_CaseFileID = value
            RaisePropertyChanged("CaseFileID")
        End Set
    End Property

    Private m_CaseFileNumber As String
    Public Property CaseFileNumber() As String
        Get
            Return m_CaseFileNumber
        End Get
        Set(ByVal value As String)
            m_CaseFileNumber = value
            RaisePropertyChanged("CaseFileNumber")
        End Set
    End Property

    ''' <summary>
    ''' As a non-nullable Date it holds the language's default date until the caller sets it.
    ''' OnModifySanction2 copies it unchanged into the sanction view model.
    ''' </summary>
    Private m_OpenDate As Date
    Public Property OpenDate() As Date
        Get
            Return m_OpenDate
        End Get
        Set(ByVal value As Date)
            m_OpenDate = value
            RaisePropertyChanged("OpenDate")
        End Set
    End Property

    Private m_ClosedDate As Date
    Public Property ClosedDate() As Date
        Get
            Return m_ClosedDate
        End Get
        Set(ByVal value As Date)
            m_ClosedDate = value
            RaisePropertyChanged("ClosedDate")
        End Set
    End Property

    Private m_Subject As String
    Public Property Subject() As String
        Get
            Return m_Subject
        End Get
        Set(ByVal value As String)
            m_Subject = value
            RaisePropertyChanged("Subject")
        End Set
    End Property

    Private m_SubjectType As String
    Public Property SubjectType() As String
        Get
            Return m_SubjectType
        End Get
        Set(ByVal value As String)
            m_SubjectType = value
            RaisePropertyChanged("SubjectType")
        End Set
    End Property

    Private m_NotificationDate As Nullable(Of Date)
    Public Property NotificationDate() As Nullable(Of Date)
        Get
            Return m_NotificationDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_NotificationDate = value
            RaisePropertyChanged("NotificationDate")
        End Set
    End Property

    Private m_DateOfAppeal As Nullable(Of Date)
    Public Property DateOfAppeal() As Nullable(Of Date)
        Get
            Return m_DateOfAppeal
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_DateOfAppeal = value
            RaisePropertyChanged("DateOfAppeal")
        End Set
    End Property

    Private m_Appellant As String
    Public Property Appellant() As String
        Get
            Return m_Appellant
        End Get
        Set(ByVal value As String)
            m_Appellant = value
            RaisePropertyChanged("Appellant")
        End Set
    End Property

    Private m_CaseAppealReason As String
    Public Property CaseAppealReason() As String
        Get
            Return m_CaseAppealReason
        End Get
        Set(ByVal value As String)
            m_CaseAppealReason = value
            RaisePropertyChanged("CaseAppealReason")
        End Set
    End Property

    Private m_LastDateToAppeal As Nullable(Of Date)
    Public Property LastDateToAppeal() As Nullable(Of Date)
        Get
            Return m_LastDateToAppeal
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_LastDateToAppeal = value
            RaisePropertyChanged("LastDateToAppeal")
        End Set
    End Property

    Private m_TotalClaimAmount As Nullable(Of Decimal)
    Public Property TotalClaimAmount() As Nullable(Of Decimal)
        Get
            Return m_TotalClaimAmount
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            m_TotalClaimAmount = value
            RaisePropertyChanged("TotalClaimAmount")
        End Set
    End Property

    Private m_ClaimDueDate As Nullable(Of Date)
    Public Property ClaimDueDate() As Nullable(Of Date)
        Get
            Return m_ClaimDueDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_ClaimDueDate = value
            RaisePropertyChanged("ClaimDueDate")
        End Set
    End Property

    Private m_SanctionType As String
    Public Property SanctionType() As String
        Get
            Return m_SanctionType
        End Get
        Set(ByVal value As String)
            m_SanctionType = value
            RaisePropertyChanged("SanctionType")
        End Set
    End Property

    Private m_SanctionTerm As String
    Public Property SanctionTerm() As String
        Get
            Return m_SanctionTerm
        End Get
        Set(ByVal value As String)
            m_SanctionTerm = value
            RaisePropertyChanged("SanctionTerm")
        End Set
    End Property

    Private m_TermDates As String
    Public Property TermDates() As String
        Get
            Return m_TermDates
        End Get
        Set(ByVal value As String)
            m_TermDates = value
            RaisePropertyChanged("TermDates")
        End Set
    End Property

    Private m_Investigators As String
    Public Property Investigators() As String
        Get
            Return m_Investigators
        End Get
        Set(ByVal value As String)
            m_Investigators = value
            RaisePropertyChanged("Investigators")
        End Set
    End Property

    Private m_InvestigationReason As String
    Public Property InvestigationReason() As String
        Get
            Return m_InvestigationReason
        End Get
        Set(ByVal value As String)
            m_InvestigationReason = value
            RaisePropertyChanged("InvestigationReason")
        End Set
    End Property

    ''' <summary>
    ''' Only the three fields that OnSave persists (ruling officer, hearing date and location) mark
    ''' the page dirty. Every other property only raises change notification.
    ''' </summary>
    Private m_RulingOfficer As String
    Public Property RulingOfficer() As String
        Get
            Return m_RulingOfficer
        End Get
        Set(ByVal value As String)
            m_RulingOfficer = value
            PageIsDirty = True
            RaisePropertyChanged("RulingOfficer")
        End Set
    End Property

    Private m_HearingDate As Nullable(Of Date)
    Public Property HearingDate() As Nullable(Of Date)
        Get
            Return m_HearingDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_HearingDate = value
            PageIsDirty = True
            RaisePropertyChanged("HearingDate")
        End Set
    End Property

    Private m_HearingLocation As String
    Public Property HearingLocation() As String
        Get
            Return m_HearingLocation
        End Get
        Set(ByVal value As String)
            m_HearingLocation = value
            PageIsDirty = True
            RaisePropertyChanged("HearingLocation")
        End Set
    End Property

    ''' <summary>
    ''' Both constructors fill this from ConfigurationVM.SanctionStatuses, and its setter raises no
    ''' change notification.
    ''' </summary>
    Private m_SanctionStatuses As IList(Of Lookup.SanctionStatus)
    Public Property SanctionStatuses() As IList(Of Lookup.SanctionStatus)
        Get
            Return m_SanctionStatuses
        End Get
        Set(ByVal value As IList(Of Lookup.SanctionStatus))
            m_SanctionStatuses = value
        End Set
    End Property

    ''' <summary>
    ''' May stay Nothing, and OnSave then leaves lkSanctionStatusID unset on the saved record.
    ''' Unlike the three edited fields, this setter does not set PageIsDirty.
    ''' </summary>
    Private m_SanctionStatus As Lookup.SanctionStatus
    Public Property SanctionStatus() As Lookup.SanctionStatus
        Get
            Return m_SanctionStatus
        End Get
        Set(ByVal value As Lookup.SanctionStatus)
            m_SanctionStatus = value
            RaisePropertyChanged("SanctionStatus")
        End Set
    End Property
    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Created on the first read and cached, so later reads return the same instance. It is
            ' bound to the existing thread only when a loaded hearing carries a CommentThreadID;
            ' without a loaded hearing, or without a thread ID, it is a new empty thread.
            If m_ThreadedCommentsVM Is Nothing Then
                If m_CaseFairHearing Is Nothing Then
                    m_ThreadedCommentsVM = New ThreadedComments
                Else
                    If m_CaseFairHearing.CommentThreadID.HasValue Then
                        ' Get the existing comment thread view model
                        m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread With {.ID = m_CaseFairHearing.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments
                    End If
                End If
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Private m_Family As Model.Family
    Public Property Family() As Model.Family
        Get
            Return m_Family
        End Get
        Set(ByVal value As Model.Family)
            m_Family = value
            RaisePropertyChanged("Family")
        End Set
    End Property

    Private m_AppUser As Model.AppUser
    Public Property AppUser() As Model.AppUser
        Get
            Return m_AppUser
        End Get
        Set(ByVal value As Model.AppUser)
            m_AppUser = value
            RaisePropertyChanged("AppUser")
        End Set
    End Property

    Private m_CommunicationPopup As CommunicationPopup
    Public Property CommunicationPopup() As CommunicationPopup
        Get
            Return m_CommunicationPopup
        End Get
        Set(ByVal value As CommunicationPopup)
            m_CommunicationPopup = value
            RaisePropertyChanged("CommunicationPopup")
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new RelayCommand. Save and ModifySanction can execute only while
    ''' SecurityManager.HasUpdateAccess passes with the same arguments, and cancel has no condition.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave,
                                    Function() SecurityManager.HasUpdateAccess(60078, True))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Public ReadOnly Property ModifySanction() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnModifySanction2, Function() SecurityManager.HasUpdateAccess(60078, True))
        End Get
    End Property

    ''' <summary>
    ''' Copies the created and last-modified stamps of the loaded hearing into a new AuditDetails.
    ''' It needs m_CaseFairHearing to be non-null.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        AuditDetailsVM = New AuditDetails
        AuditDetailsVM.CreatedDate = m_CaseFairHearing.CreatedDate
        AuditDetailsVM.CreatedByUser = m_CaseFairHearing.CreatedBy
        AuditDetailsVM.LastModifiedDate = m_CaseFairHearing.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = m_CaseFairHearing.LastModifiedBy
    End Sub
    Private Sub OnSave(ByVal NavigateTo As Object)

        ' Clears errors first because Validate passes only when ValidationErrors is empty as a
        ' whole. Errors left from an earlier failed attempt would otherwise block this save.
        ClearAllValidationErrors()
        If Validate() Then

            ' Builds a new model from the bound values instead of editing m_CaseFairHearing. For a
            ' hearing that was never saved, ID is zero here.
            Dim saveCaseFairHearing As New Model.CaseFairHearing
            saveCaseFairHearing.ID = ID
            saveCaseFairHearing.CaseFileID = CaseFileID
            saveCaseFairHearing.Location = HearingLocation
            ' Reading Value cannot fail here, because Validate rejects a HearingDate of Nothing.
            saveCaseFairHearing.HearingDate = HearingDate.Value
            saveCaseFairHearing.RulingOfficer = RulingOfficer
            If SanctionStatus IsNot Nothing Then
                saveCaseFairHearing.lkSanctionStatusID = SanctionStatus.ID
            End If
            'threaded comments
            Dim saved As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
            ' The thread is saved before the hearing so that its ID can be stored on the hearing.
            ' If the thread save reports False, CommentThreadID stays unset on the model being
            ' saved.
            If saved Then
                saveCaseFairHearing.CommentThreadID = ThreadedCommentsVM.CommentThreadID
            End If

            'save the record
            saveCaseFairHearing.ID = Model.CaseFairHearing.Save(saveCaseFairHearing)

            ' Me.ID is updated from the value Save returns only after this check, so zero here
            ' still means this save created the record.
            If Me.ID = 0 Then
                PostStatusMessage(StringTable.CaseFile.CaseFairHearing.InformationalMessages.CaseFairHearingCreatedSuccess)
            Else
                PostStatusMessage(StringTable.CaseFile.CaseFairHearing.InformationalMessages.CaseFairHearingUpdatedSuccess)
            End If
            ' Storing the returned ID makes a second save from the same screen take the update
            ' branch. For example, a first save that returns 42 sets ID to 42, and the next save
            ' posts the updated message.
            Me.ID = saveCaseFairHearing.ID

            ' Reached only after validation and saving succeed. A failed validation leaves the
            ' dirty flag as it was.
            PageIsDirty = False

            ' When the file is not open, the user stays on this screen with no navigation.
            ' Otherwise the prompt's answer is passed to OnSendNotification as the message box
            ' callback, with Subject formatted into the prompt text.
            If IsFileOpen Then
                Dim notificationText As String = String.Format(StringTable.CaseFile.InformationalMessages.SendNotification, Subject)
                ShowMessageBox(notificationText.ToString, "Send Notification", MessageBoxButton.YesNo, MessageBoxImage.Information, Nothing, AddressOf Me.OnSendNotification, False, False)
            End If

        Else
            ' Nothing is saved on this path. The errors added by Validate are shown in the
            ' summary.
            IsValidationErrorSummaryVisible = True
        End If

    End Sub
    ''' <summary>
    ''' Every branch ends in OnCommunicationPopupClose, so the user returns to the case file
    ''' whatever button was pressed. A queue entry is written only for Yes when a Family is set.
    ''' </summary>
    Private Sub OnSendNotification(ByVal Param As MessageBoxButtonPressedEventArgs)
        Dim selected As MessageBoxResult = Param.Result
        If selected = MessageBoxResult.Yes Then
            Dim CommToQueue As New Model.CommunicationQueue
            If m_Family IsNot Nothing Then
                '  Save specific families saved in Communication Queue
                CommToQueue.FamilyID = m_Family.ID
                CommToQueue.CommunicationTypeID = 13
                CommToQueue.TemplateEnumID = TemplateType.TemplateEnum.FairHearingNotification
                CommToQueue.ctCommunicationTemplateTypeID = CInt(Lookup.Lookup.Lookups.TemplateType.Letter)
                CommToQueue.ClinicID = m_Family.ClinicID
                ' The entry goes into the queue marked as not yet sent, and
                ' AddOrUpdateToCommunicationQueue receives it. The family's own clinic is used as
                ' the entry's ClinicID.
                CommToQueue.CommunicationSent = False
                Model.CommunicationQueue.AddOrUpdateToCommunicationQueue(CommToQueue)
                OnCommunicationPopupClose()
            Else
                OnCommunicationPopupClose()
            End If
        Else
            OnCommunicationPopupClose()
        End If
    End Sub

    ''' <summary>
    ''' Loads the case file again by CaseFileID and wraps it in a new CaseFile view model instead of
    ''' reusing the CaseFile property. It then publishes NavigationManagerNavigateEvent with the
    ''' "CaseFile" view.
    ''' </summary>
    Private Sub OnCommunicationPopupClose()
        Dim cf = New CaseFile(Model.CaseFile.GetCaseFile(Me.CaseFileID))
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {
                             .View = "CaseFile",
                             .ViewModel = cf})
    End Sub
    ''' <summary>
    ''' Navigates the same way as OnCommunicationPopupClose without saving, and it does not check
    ''' PageIsDirty, so unsaved edits are dropped.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)

        Dim cf = New CaseFile(Model.CaseFile.GetCaseFile(Me.CaseFileID))
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {
                             .View = "CaseFile",
                             .ViewModel = cf})
    End Sub
    ''' <summary>
    ''' Works from the m_CaseFile held by this instance rather than reloading it, so it reflects
    ''' that object as it was when assigned.
    ''' </summary>
    Private Sub OnModifySanction(ByVal NavigateTo As Object)

        ' Need to navigate to modify existing sanction or previously saved investigation
        Dim cfs As CaseSanction
        Dim cf2 As Model.CaseFile
        If m_CaseFile.CaseSanctions.Count = 0 Then
            cfs = New CaseSanction
        Else
            ' The last element is treated as the latest sanction. For example, with three
            ' sanctions, index 2 picks the third.
            Dim index = m_CaseFile.CaseSanctions.Count - 1
            cfs = New CaseSanction(m_CaseFile.CaseSanctions.ElementAtOrDefault(index))
        End If
        cfs.IsFileOpen = True
        cfs.CaseFileID = Me.CaseFileID
        ' Reads the stored case file only to find out whether it is closed. A closed date turns
        ' IsFileOpen off.
        cf2 = Model.CaseFile.GetCaseFile(cfs.CaseFileID)
        cfs.CaseFileID = ID
        If cf2.DateClosed.HasValue Then
            cfs.ClosedDate = cf2.DateClosed.Value
            cfs.IsFileOpen = False
        Else
            cfs.IsFileOpen = True
        End If
        'my updates
        cfs.CaseFileNumber = CaseFileNumber
        cfs.OpenDate = OpenDate
        cfs.Family = Me.Family
        cfs.Subject = Me.Subject
        cfs.SubjectType = Me.SubjectType
        'end my updates

        Dim name As String
        If m_CaseFile.CaseSanctions.Count = 0 Then
            cfs = New CaseSanction
        Else
            Dim index = m_CaseFile.CaseSanctions.Count - 1
            cfs = New CaseSanction(m_CaseFile.CaseSanctions.ElementAtOrDefault(index))
            cfs.SelectedIndividualIDs = Model.SanctionedIndividual.GetSanctionedIndividualIDs(cfs.ID)
            Dim SancList As List(Of String) = Model.SanctionedIndividual.GetSanctionedIndividuals(cfs.ID)
            For Each name In SancList
                cfs.SelectedIndividuals = cfs.SelectedIndividuals & name & vbCrLf
            Next
            Dim sanctionedname = cfs.SelectedIndividuals
            cfs.SelectedIndividuals = sanctionedname

        End If
        If m_CaseFile.CaseInvestigations.Count > 0 Then
            ' index is the count, so index - 1 picks the last investigation. For example, with two
            ' investigations, element 1 is used.
            Dim index = m_CaseFile.CaseInvestigations.Count
            Dim InvestigatorsList As List(Of Model.CaseInvestigator) = Model.CaseInvestigation.GetInvestigators(m_CaseFile.CaseInvestigations.ElementAtOrDefault(index - 1).ID)
            cfs.HasInvestigation = True
            cfs.InvestigationReason = m_CaseFile.CaseInvestigations.ElementAtOrDefault(index - 1).CaseInvestigationReason.Name
            For Each i In InvestigatorsList
                Dim InvestigatorUser As Model.AppUser = Model.AppUser.GetUser(i.AppUserID)
                ' Len returns 0 for Nothing, so the first name is assigned without a separator.
                ' Each later name is put in front, so investigators A, B, C in list order give "C,
                ' B, A".
                If Len(cfs.Investigators) = 0 Then
                    cfs.Investigators = InvestigatorUser.Person.FullName
                Else
                    cfs.Investigators = InvestigatorUser.Person.FullName & ", " & cfs.Investigators
                End If
            Next
        Else
            cfs.HasInvestigation = False
        End If

        'Send the sanction Object using the case sanction viewModel
        Dim fhn As Events.VendorServicesNavigateEvent
        fhn = EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)

        fhn.Publish(New Events.NavMgrNavigationPayload With {
                             .View = "CaseSanction",
                             .ViewModel = cfs})
    End Sub
    ''' <summary>
    ''' This is the method that ModifySanction runs. It loads the case file again by CaseFileID, so
    ''' it reads the current sanctions and investigations instead of the CaseFile property.
    ''' </summary>
    Private Sub OnModifySanction2(ByVal NavigateTo As Object)

        ' Need to navigate to modify existing sanction or previously saved investigation

        'get the case file object
        Dim cf = Model.CaseFile.GetCaseFile(Me.CaseFileID)
        Dim cfs As CaseSanction

        ' With no sanctions the target is a blank CaseSanction. Otherwise it wraps the last
        ' sanction and also loads that sanction's individual IDs and names.
        If cf.CaseSanctions.Count = 0 Then
            cfs = New CaseSanction
        Else
            Dim index = cf.CaseSanctions.Count - 1
            cfs = New CaseSanction(cf.CaseSanctions.ElementAtOrDefault(index))
            cfs.SelectedIndividualIDs = Model.SanctionedIndividual.GetSanctionedIndividualIDs(cfs.ID)
            Dim SancList As List(Of String) = Model.SanctionedIndividual.GetSanctionedIndividuals(cfs.ID)
            Dim name As String
            ' The & operator treats Nothing as an empty string, and each name is followed by a
            ' line break. For example, names A and B give A, a line break, B, and a line break.
            For Each name In SancList
                cfs.SelectedIndividuals = cfs.SelectedIndividuals & name & vbCrLf
            Next
        End If
        cfs.AppUser = cf.AppUser
        cfs.Family = Me.Family
        cfs.CaseFileID = Me.CaseFileID
        ' A closed date on the loaded case file is copied and marks the sanction screen as closed.
        ' Without one, the file is treated as open.
        If cf.DateClosed.HasValue Then
            cfs.ClosedDate = cf.DateClosed.Value
            cfs.IsFileOpen = False
        Else
            cfs.IsFileOpen = True
        End If
        'my updates
        cfs.CaseFileNumber = Me.CaseFileNumber
        cfs.OpenDate = Me.OpenDate

        ' With a Family set, the subject is its first parent or guardian. Otherwise the subject is
        ' the person behind the case file's AppUser, and each branch sets its own SubjectType
        ' literal.
        If Me.Family IsNot Nothing Then
            cfs.Subject = Me.Family.ParentGuardian1.FullName
            cfs.SubjectType = "Family/Participant"
            ' RedeemedFoodCosts covers every individual that GetIndividuals returns for the
            ' family, passed as their ID list together with the family ID.
            Dim individualList As IList(Of Model.Individual) = Model.Family.GetIndividuals(Me.Family.ID)
            Dim familyMembers = (From x In individualList
                                 Select x.ID).ToList
            cfs.RedeemedFoodCosts = Model.Family.GetRedeemedFoodCostsByFamily(Me.Family.ID, familyMembers)
        Else
            cfs.Subject = cf.AppUser.Person.FullName
            cfs.SubjectType = "WIC Staff"
        End If

        'end my updates

        If cf.CaseInvestigations.Count > 0 Then
            Dim index = cf.CaseInvestigations.Count
            ' As in OnModifySanction, the last investigation is used: its reason name is copied,
            ' and its investigators are joined with the newest name first.
            Dim InvestigatorsList As List(Of Model.CaseInvestigator) = Model.CaseInvestigation.GetInvestigators(cf.CaseInvestigations.ElementAtOrDefault(index - 1).ID)
            cfs.HasInvestigation = True
            cfs.InvestigationReason = cf.CaseInvestigations.ElementAtOrDefault(index - 1).CaseInvestigationReason.Name

            For Each i In InvestigatorsList
                Dim InvestigatorUser As Model.AppUser = Model.AppUser.GetUser(i.AppUserID)
                If Len(cfs.Investigators) = 0 Then
                    cfs.Investigators = InvestigatorUser.Person.FullName
                Else
                    cfs.Investigators = InvestigatorUser.Person.FullName & ", " & cfs.Investigators
                End If
            Next
        Else
            cfs.HasInvestigation = False
        End If

        'Send the sanction Object using the case sanction viewModel
        Dim fhn As Events.VendorServicesNavigateEvent
        ' Publishes on VendorServicesNavigateEvent with the "CaseSanction" view, whereas save and
        ' cancel return to the case file through NavigationManagerNavigateEvent.
        fhn = EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)

        fhn.Publish(New Events.NavMgrNavigationPayload With {
                             .View = "CaseSanction",
                             .ViewModel = cfs})
    End Sub

    '-----------------------------------
    Private Function Validate() As Boolean
        ' Trim and Len both treat Nothing as empty, so a null or all-space ruling officer or
        ' location fails. All three checks always run and add their errors under the "FairHearing"
        ' key, so every missing field is reported at once.
        If Len(Trim(RulingOfficer)) = 0 Then
            AddValidationError("FairHearing", StringTable.CaseFile.ValidationErrorMessages.RulingOfficer, MessageType.Erratum)
        End If
        If HearingDate Is Nothing Then
            AddValidationError("FairHearing", StringTable.CaseFile.ValidationErrorMessages.HearingDate, MessageType.Erratum)
        End If

        If Len(Trim(HearingLocation)) = 0 Then
            AddValidationError("FairHearing", StringTable.CaseFile.ValidationErrorMessages.HearingLocation, MessageType.Erratum)
        End If
        ' This counts every entry in ValidationErrors, not only the three added above, so any
        ' other error present also makes validation fail.
        If ValidationErrors.Count = 0 Then

            Return True
        End If
        Return False
    End Function
End Class
