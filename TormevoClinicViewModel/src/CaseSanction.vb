' View model for creating or editing one case sanction. The second constructor copies a
' Model.CaseSanction into bindable properties, and both constructors take the type and term pick
' lists from ConfigurationVM. A save starts in OnSave, which may first open the
' SanctionedIndividuals popup; that popup's save event leads into Save. Save validates, then
' stores the comment thread, the sanction and the selected individual IDs. After a save it either
' navigates back to the case file or asks whether to queue a notification letter. Setting
' SanctionTerm recalculates TermDates, and several setters mark PageIsDirty so the page knows
' there are unsaved edits.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows
Imports System.Windows.Input

Imports Tormevo.Utilities.Logging

Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Model.AppManager

Imports Tormevo.Utilities
Imports Tormevo.Clinic.ViewModel.Events


''' <summary>
''' RaisePropertyChanged, PageIsDirty, the validation helpers, ShowMessageBox and PostStatusMessage
''' are used here without being declared in this class.
''' </summary>
Public Class CaseSanction
    Inherits ViewModelBase

#Region " Properties "

#Region " Audit Properties "
    Public Property AuditDetailsVM As AuditDetails
#End Region

    Private m_HasSanctionedIndividuals As Boolean
    Public Property HasSanctionedIndividuals() As Boolean
        Get
            Return m_HasSanctionedIndividuals
        End Get
        Set(ByVal value As Boolean)
            m_HasSanctionedIndividuals = value
            RaisePropertyChanged("HasSanctionedIndividuals")
        End Set
    End Property

    Private m_HasInvestigation As Boolean
    Public Property HasInvestigation() As Boolean
        Get
            Return m_HasInvestigation
        End Get
        Set(ByVal value As Boolean)
            m_HasInvestigation = value
            RaisePropertyChanged("HasInvestigation")
        End Set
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

    ''' <summary>
    ''' Holds the model passed to the loading constructor and stays Nothing with the parameterless
    ''' one. Only ThreadedCommentsVM and InitializeAuditDetails read it. Save builds a new model
    ''' instead of updating this one.
    ''' </summary>
    Private m_CaseSanction As Model.CaseSanction

    ''' <summary>
    ''' Controls three things: whether OnSave routes through the individuals popup, whether Save
    ''' stores SelectedIndividualIDs, and whether the notification prompt appears after a save.
    ''' </summary>
    Private m_IsFileOpen As Boolean
    Public Property IsFileOpen() As Boolean
        Get
            Return m_IsFileOpen
        End Get
        Set(ByVal value As Boolean)
            m_IsFileOpen = value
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

    ''' <summary>
    ''' TotalClaimAmount, ClaimDueDate, NotificationDate, SanctionStatus, SanctionType and
    ''' SanctionTerm set PageIsDirty in their setters. The loading constructor writes their backing
    ''' fields directly, so loading a record does not mark the page dirty.
    ''' </summary>
    Private m_TotalClaimAmount As Nullable(Of Decimal)
    Public Property TotalClaimAmount() As Nullable(Of Decimal)
        Get
            Return m_TotalClaimAmount
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            m_TotalClaimAmount = value
            Me.PageIsDirty = True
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
            Me.PageIsDirty = True
            RaisePropertyChanged("ClaimDueDate")
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this setter does not set PageIsDirty. This class never loads or saves
    ''' the value.
    ''' </summary>
    Private m_RedeemedFoodCosts As Nullable(Of Decimal)
    Public Property RedeemedFoodCosts() As Nullable(Of Decimal)
        Get
            Return m_RedeemedFoodCosts
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            m_RedeemedFoodCosts = value
            RaisePropertyChanged("RedeemedFoodCosts")
        End Set
    End Property

    Private m_NotificationDate As Nullable(Of Date)
    Public Property NotificationDate() As Nullable(Of Date)
        Get
            Return m_NotificationDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_NotificationDate = value
            Me.PageIsDirty = True
            RaisePropertyChanged("NotificationDate")
        End Set
    End Property

    Private m_SanctionStatuses As IList(Of Lookup.SanctionStatus)
    Public Property SanctionStatuses() As IList(Of Lookup.SanctionStatus)
        Get
            Return m_SanctionStatuses
        End Get
        Set(ByVal value As IList(Of Lookup.SanctionStatus))
            m_SanctionStatuses = value
        End Set
    End Property

    Private m_SanctionStatus As Lookup.SanctionStatus
    Public Property SanctionStatus() As Lookup.SanctionStatus
        Get
            Return m_SanctionStatus
        End Get
        Set(ByVal value As Lookup.SanctionStatus)
            m_SanctionStatus = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SanctionStatus")
        End Set
    End Property

    Private m_SanctionTypes As IList(Of Lookup.SanctionType)
    Public Property SanctionTypes() As IList(Of Lookup.SanctionType)
        Get
            Return m_SanctionTypes
        End Get
        Set(ByVal value As IList(Of Lookup.SanctionType))
            m_SanctionTypes = value
        End Set
    End Property

    Private m_SanctionType As Lookup.SanctionType
    Public Property SanctionType() As Lookup.SanctionType
        Get
            Return m_SanctionType
        End Get
        Set(ByVal value As Lookup.SanctionType)
            m_SanctionType = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SanctionType")
        End Set
    End Property

    Private m_SanctionTerms As IList(Of Lookup.SanctionTerm)
    Public Property SanctionTerms() As IList(Of Lookup.SanctionTerm)
        Get
            Return m_SanctionTerms
        End Get
        Set(ByVal value As IList(Of Lookup.SanctionTerm))
            m_SanctionTerms = value
        End Set
    End Property

    Private m_SanctionTerm As Lookup.SanctionTerm
    Public Property SanctionTerm() As Lookup.SanctionTerm
        Get
            Return m_SanctionTerm
        End Get
        Set(ByVal value As Lookup.SanctionTerm)
            ' Only assigning through this property recalculates the term dates. The constructor
            ' sets m_SanctionTerm directly, so a loaded record keeps its stored EstTermDate text.
            m_SanctionTerm = value
            CalculateTermDates() 'term dates need a sanction term currently
            Me.PageIsDirty = True
            RaisePropertyChanged("SanctionTerm")
        End Set
    End Property

    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get

            ' Built once, then cached. Save reads m_ThreadedCommentsVM directly rather than this
            ' property, so this getter must have been read, as the bound view does, before Save
            ' runs.
            If m_ThreadedCommentsVM Is Nothing Then
                'check and see if we have a comment thread at all
                If m_CaseSanction Is Nothing Then
                    m_ThreadedCommentsVM = New ThreadedComments()
                Else
                    ' An existing sanction with a stored thread ID gets a view model tied to that
                    ' thread. Any other case gets an empty one, and Save links that thread later
                    ' only if comments were written.
                    If m_CaseSanction.CommentThreadID.HasValue Then
                        m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread() With {.ID = m_CaseSanction.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments()
                    End If
                End If

            End If

            Return m_ThreadedCommentsVM
        End Get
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

    Private m_SanctionedIndividualsPopup As SanctionedIndividuals
    Public Property SanctionedIndividualsPopup() As SanctionedIndividuals
        Get
            Return m_SanctionedIndividualsPopup
        End Get
        Set(ByVal value As SanctionedIndividuals)
            m_SanctionedIndividualsPopup = value
            RaisePropertyChanged("SanctionedIndividualsPopup")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list in both constructors and is replaced whole by each popup result.
    ''' Save writes it under the sanction ID when IsFileOpen is True.
    ''' </summary>
    Private m_SelectedIndividualIDs As List(Of Integer)
    Public Property SelectedIndividualIDs() As List(Of Integer)
        Get
            Return m_SelectedIndividualIDs
        End Get
        Set(ByVal value As List(Of Integer))
            m_SelectedIndividualIDs = value
            RaisePropertyChanged("SelectedIndividualIDs")
        End Set
    End Property

    ''' <summary>
    ''' Newline-separated names that OnSaveSelectedIndividuals rebuilds from the stored records
    ''' after saving them, not from the IDs the popup returned.
    ''' </summary>
    Private m_SelectedIndividuals As String
    Public Property SelectedIndividuals() As String
        Get
            Return m_SelectedIndividuals
        End Get
        Set(ByVal value As String)
            m_SelectedIndividuals = value
            RaisePropertyChanged("SelectedIndividuals")
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Used for a new sanction. ID stays 0, m_CaseSanction and AuditDetailsVM stay Nothing, and no
    ''' type or term is preselected.
    ''' </summary>
    Public Sub New()

        'default the member lists
        m_SelectedIndividualIDs = New List(Of Integer)

        'fill lists used on the UI
        Me.m_SanctionTypes = ConfigurationVM.SanctionTypes
        Me.m_SanctionTerms = ConfigurationVM.SanctionTerms

    End Sub

    ''' <summary>
    ''' _CaseSanction must not be Nothing. Its CaseFileID is used later to reload the case file on
    ''' every navigation back.
    ''' </summary>
    Public Sub New(ByVal _CaseSanction As Model.CaseSanction)

        'default the member lists
        m_SelectedIndividualIDs = New List(Of Integer)

        m_CaseSanction = _CaseSanction

        CaseFileID = _CaseSanction.CaseFileID

        'fill lists used on the UI
        Me.m_SanctionTypes = ConfigurationVM.SanctionTypes
        Me.m_SanctionTerms = ConfigurationVM.SanctionTerms

        ' Single throws unless exactly one configured sanction type has the stored ID. The same
        ' holds for the term on the next line, so the stored IDs must exist in ConfigurationVM.
        m_SanctionType = ConfigurationVM.SanctionTypes.Where(Function(_Item) _Item.ID = _CaseSanction.ctSanctionTypeID).Single
        m_SanctionTerm = ConfigurationVM.SanctionTerms.Where(Function(_Item) _Item.ID = _CaseSanction.ctSanctionTermID).Single
        ' The stored estimate text is shown as it is rather than recomputed by CalculateTermDates.
        TermDates = _CaseSanction.EstTermDate
        m_TotalClaimAmount = _CaseSanction.TotalClaimAmount
        m_ClaimDueDate = _CaseSanction.ClaimDueDate
        m_NotificationDate = _CaseSanction.NotificationDate

        'summary
        m_ID = _CaseSanction.ID

        ' This runs after m_ID is assigned so the lookup uses the loaded ID. For example, ID 57
        ' with two stored names gives HasSanctionedIndividuals True, while ID 0 gives False
        ' whatever the lookup returns.
        Dim l_IndividualList As List(Of String) = Model.SanctionedIndividual.GetSanctionedIndividuals(Me.ID)

        ' HasSanctionedIndividuals is true for a saved sanction (nonzero ID) whose lookup
        ' returns at least one name.
        If Me.ID = 0 OrElse l_IndividualList.Count = 0 Then
            HasSanctionedIndividuals = False
        Else
            HasSanctionedIndividuals = True
        End If

        'build related view models
        InitializeAuditDetails()

    End Sub

#End Region

#Region " Command Properties / Methods "

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' Each read creates a new RelayCommand. It can execute only while the user has update
            ' access to the CaseSanction_B_P element, and the same check gates both DQ test
            ' commands.
            Return New RelayCommand(AddressOf OnSave, Function(b) SecurityManager.HasUpdateAccess(Model.SecureableElement.CaseSanction_B_P, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SelectIndividuals() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectIndividuals)
        End Get
    End Property

    'DQ TEST COMMANDS
    Public ReadOnly Property SetIndividualDQTest() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSetIndividualDQTest, Function(b) SecurityManager.HasUpdateAccess(Model.SecureableElement.CaseSanction_B_P, True))
        End Get
    End Property
    ''' <summary>
    ''' The command parameter is ignored, and the model call takes no argument tied to this
    ''' sanction.
    ''' </summary>
    Private Sub OnSetIndividualDQTest(ByVal NavigateTo As Object)
        Model.CaseSanction.SetIndividualDQTest()
    End Sub
    Public ReadOnly Property RemoveIndividualDQTest() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveIndividualDQTest, Function(b) SecurityManager.HasUpdateAccess(Model.SecureableElement.CaseSanction_B_P, True))
        End Get
    End Property
    Private Sub OnRemoveIndividualDQTest(ByVal NavigateTo As Object)
        Model.CaseSanction.RemoveIndividualDQStatus()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Calculates the approximate term start and end dates 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub CalculateTermDates()
        'calculate the term dates and show them
        If Not m_SanctionTerm Is Nothing Then
            ' Start is OpenDate and end is start plus SanctionTerm.Days. For example, a 30-day
            ' term starting on the 1st of a 31-day month gives the 1st and the 31st, joined by " -
            ' " in the current culture's short date format. With no term selected, TermDates is
            ' left unchanged.
            Dim l_EffectiveTermStartDate As Date = Me.OpenDate
            Dim l_EffectiveTermEndDate As Date = DateAdd(Microsoft.VisualBasic.DateInterval.Day, Me.SanctionTerm.Days, l_EffectiveTermStartDate)

            Me.TermDates = l_EffectiveTermStartDate.ToShortDateString & " - " & l_EffectiveTermEndDate.ToShortDateString
        End If
    End Sub

    ''' <summary>
    ''' Reads m_CaseSanction without a Nothing check, so it is called only from the loading
    ''' constructor.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        AuditDetailsVM = New AuditDetails
        AuditDetailsVM.CreatedDate = m_CaseSanction.CreatedDate
        AuditDetailsVM.CreatedByUser = m_CaseSanction.CreatedBy
        AuditDetailsVM.LastModifiedDate = m_CaseSanction.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = m_CaseSanction.LastModifiedBy
    End Sub

    ''' <summary>
    ''' Check for sanctioned individuals before saving
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks></remarks>
    Private Sub OnSave(ByVal NavigateTo As Object)

        ' When a term is chosen, the file is open and a Family is set, the save goes through the
        ' individuals popup unless individuals are already stored under the current ID. Otherwise
        ' it saves straight away.
        If Not Me.SanctionTerm Is Nothing And Me.IsFileOpen AndAlso Not Me.Family Is Nothing Then
            ' If individuals are already stored under the current ID, the popup is skipped.
            ' Otherwise the popup lists the family's members; its save leads to
            ' OnSaveSanctionedIndividuals and then Save, while its cancel does nothing, leaving
            ' the sanction unsaved.
            Dim l_IndividualList As List(Of String) = Model.SanctionedIndividual.GetSanctionedIndividuals(Me.ID)
            If l_IndividualList.Count = 0 Then
                'We should have sanctioned individuals, show the popup.
                Me.SanctionedIndividualsPopup = New SanctionedIndividuals(Me.Family.ID)
                ' Each OnSave that reaches here replaces the previous popup with a new instance
                ' and attaches handlers to it.
                AddHandler Me.SanctionedIndividualsPopup.SaveButtonPressed, AddressOf OnSaveSanctionedIndividuals
                AddHandler Me.SanctionedIndividualsPopup.CancelButtonPressed, AddressOf OnCancelSanctionedIndividuals
                Me.SanctionedIndividualsPopup.ShowPopup = True
            Else
                ' A direct save keeps whatever SelectedIndividualIDs already holds.
                Me.Save()
            End If
        Else
            Me.Save()
        End If

    End Sub

    Private Sub OnCancelSanctionedIndividuals()
        'do nothing...this is a requirement
    End Sub

    ''' <summary>
    ''' Handler for the popup opened by the SelectIndividuals command. The IDs are kept even when
    ''' the sanction is unsaved, so a later Save still writes them when IsFileOpen is True.
    ''' </summary>
    Private Sub OnSaveSelectedIndividuals(ByVal _IDs As List(Of Integer))
        'Save selected individuals with list of them on form letter.
        Me.SelectedIndividualIDs = _IDs
        ' The text is cleared first so the list is rebuilt from scratch; the unsaved-sanction
        ' branch leaves it empty.
        Me.SelectedIndividuals = ""

        ' Individuals need a stored sanction ID to attach to, so a sanction with ID 0 only gets
        ' the error message here.
        If Me.ID = 0 Then
            Me.ShowMessageBox(StringTable.CaseFile.CaseSanction.ErrorMessages.SanctionedIndividialsSaving, "Save Sanctioned Individual Error", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)

        Else
            Model.SanctionedIndividual.SaveSanctionedIndividuals(Me.SelectedIndividualIDs, Me.ID)

            Dim l_IndividualList As List(Of String) = Model.SanctionedIndividual.GetSanctionedIndividuals(Me.ID)

            For Each lv_Individual As String In l_IndividualList
                ' Each name gets a trailing CRLF. For example, two names produce the first name, a
                ' line break, the second name and a final line break.
                Me.SelectedIndividuals &= lv_Individual & vbCrLf
            Next

            ' Each &= above already raises PropertyChanged through the setter. This assignment
            ' raises it once more with the finished text.
            Me.SelectedIndividuals = Me.SelectedIndividuals
        End If

    End Sub

    ''' <summary>
    ''' Handler for the popup opened by OnSave. It stores the chosen IDs so that Save can write them
    ''' with the sanction ID it gets back.
    ''' </summary>
    Private Sub OnSaveSanctionedIndividuals(ByVal _IDs As List(Of Integer))
        'Save selected individuals with list of them on form letter.
        Me.SelectedIndividualIDs = _IDs

        Me.Save()

    End Sub

    Private Sub Save()

        ' Old errors are cleared first, because Validate decides its result from the count of
        ' ValidationErrors.
        Me.ClearAllValidationErrors()

        If Me.Validate = True Then
            ' Built fresh from the bound properties, so the audit fields of m_CaseSanction are not
            ' carried into the save.
            Dim l_CaseSanction As New Model.CaseSanction

            l_CaseSanction.ID = Me.ID
            l_CaseSanction.CaseFileID = Me.CaseFileID
            l_CaseSanction.ctSanctionTypeID = Me.SanctionType.ID
            l_CaseSanction.ctSanctionTermID = Me.SanctionTerm.ID
            l_CaseSanction.EstTermDate = Me.TermDates
            l_CaseSanction.TotalClaimAmount = Me.TotalClaimAmount
            l_CaseSanction.ClaimDueDate = Me.ClaimDueDate
            l_CaseSanction.NotificationDate = Me.NotificationDate

            'Save Threaded Comments
            Dim l_CommentsToSave As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
            ' The thread ID is set only when SaveCommentThread reports something was saved.
            ' Otherwise the new model's CommentThreadID keeps its default.
            If l_CommentsToSave Then
                l_CaseSanction.CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID()
            End If

            ' Only the model gets the returned ID here. Me.ID keeps its earlier value until after
            ' the check below, so that check still tells a create from an update.
            l_CaseSanction.ID = Model.CaseSanction.Save(l_CaseSanction)

            'Save the selected individuals with the sanction ID.
            If Me.IsFileOpen Then
                ' The returned ID is used so that the individuals of a newly created sanction
                ' attach to the new record rather than to ID 0.
                Model.SanctionedIndividual.SaveSanctionedIndividuals(Me.SelectedIndividualIDs, l_CaseSanction.ID)
            End If

            Me.PageIsDirty = False

            ' Me.ID still holds the value from before the save. For example, 0 means the record
            ' was just created and picks the created message, while 57 picks the updated one.
            If Me.ID = 0 Then
                Me.PostStatusMessage(StringTable.CaseFile.CaseSanction.InformationalMessages.CaseSanctionCreatedSuccess)
            Else
                Me.PostStatusMessage(StringTable.CaseFile.CaseSanction.InformationalMessages.CaseSanctionUpdatedSuccess)

            End If

            ' Set only now, so the next Save of this view model is treated as an update.
            Me.ID = l_CaseSanction.ID


            ' Without a Family there is no one to notify, so the save ends by returning to the
            ' case file. With a Family but IsFileOpen False, the view stays on this page.
            If Me.m_Family Is Nothing Then
                ' If no Family then no send notification and just go back to the case file
                OnCommunicationPopupClose()
            Else
                'prompt user if they want to queue a letter
                If Me.IsFileOpen Then
                    Dim l_MessageBoxText As String
                    ' The Subject is inserted into the notification prompt text.
                    l_MessageBoxText = String.Format(StringTable.CaseFile.InformationalMessages.SendNotification, Me.Subject)
                    ShowMessageBox(l_MessageBoxText.ToString(), "Send Notification", MessageBoxButton.YesNo,
                                   MessageBoxImage.Information, Nothing, AddressOf OnSendNotification, False, False)
                End If 'end send notification prompt section   
            End If 'if m_family is nothing
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If

    End Sub

    ''' <summary>
    ''' Callback for the Yes/No prompt raised at the end of Save. Every path through it ends by
    ''' navigating back to the case file; only Yes with a Family set queues a letter first.
    ''' </summary>
    Private Sub OnSendNotification(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            Dim l_CommQueue As New Model.CommunicationQueue

            If Not Me.m_Family Is Nothing Then
                l_CommQueue.FamilyID = Me.m_Family.ID
                l_CommQueue.CommunicationTypeID = 13 ' Enums.CommunicationDeliveryEnum.FacsimileLetter
                l_CommQueue.TemplateEnumID = 28 ' Enums.CommunicationTemplateEnum.CaseSanctionNotification
                ' The queued entry is tied to the family and its clinic. CommunicationSent False
                ' means the letter has not been sent yet.
                l_CommQueue.ctCommunicationTemplateTypeID = CInt(Lookup.Lookup.Lookups.TemplateType.Clinic)
                l_CommQueue.ClinicID = Me.m_Family.ClinicID
                l_CommQueue.CommunicationSent = False

                Model.CommunicationQueue.AddOrUpdateToCommunicationQueue(l_CommQueue)

                OnCommunicationPopupClose()
            Else
                OnCommunicationPopupClose()
            End If
        Else
            ' do nothing ... CaseSanction is already saved before this is launched
            OnCommunicationPopupClose()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the case file by CaseFileID so the case file view shows the data saved just before.
    ''' Navigation is requested by publishing the event, not by opening the view directly.
    ''' </summary>
    Private Sub OnCommunicationPopupClose()
        ' pass in a reloaded caseFile since it was reloaded in the middle of this method potentially

        Dim l_CaseFileVM As CaseFile = New CaseFile(Model.CaseFile.GetCaseFile(Me.CaseFileID))

        Dim l_Payload As New NavMgrNavigationPayload()
        l_Payload.View = "CaseFile"
        l_Payload.ViewModel = l_CaseFileVM
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(l_Payload)
    End Sub

    ''' <summary>
    ''' Discards edits without saving or checking PageIsDirty, then navigates exactly as
    ''' OnCommunicationPopupClose does.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)

        Dim l_CaseFileVM As CaseFile = New CaseFile(Model.CaseFile.GetCaseFile(Me.CaseFileID))

        Dim l_Payload As New NavMgrNavigationPayload()
        l_Payload.View = "CaseFile"
        l_Payload.ViewModel = l_CaseFileVM
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(l_Payload)

    End Sub

    ''' <summary>
    ''' Requires Family to be set, because its ID is read. The current SelectedIndividualIDs are
    ''' passed so the popup starts from the earlier choice.
    ''' </summary>
    Private Sub OnSelectIndividuals(ByVal NavigateTo As Object)
        'prompt for individuals


        Me.SanctionedIndividualsPopup = New SanctionedIndividuals(Me.Family.ID, SelectedIndividualIDs)
        AddHandler Me.SanctionedIndividualsPopup.SaveButtonPressed, AddressOf OnSaveSelectedIndividuals
        AddHandler Me.SanctionedIndividualsPopup.CancelButtonPressed, AddressOf OnCancelSanctionedIndividuals
        Me.SanctionedIndividualsPopup.ShowPopup = True

    End Sub

    ''' <summary>
    ''' Adds errors to the inherited ValidationErrors collection and returns True only when that
    ''' collection is empty. Save therefore clears the collection before calling this.
    ''' </summary>
    Private Function Validate() As Boolean

        If Me.SanctionType Is Nothing Then
            Me.AddValidationError("Sanction", StringTable.CaseFile.ValidationErrorMessages.SanctionType, MessageType.Erratum)
        End If

        If Me.SanctionTerm Is Nothing Then
            Me.AddValidationError("Sanction", StringTable.CaseFile.ValidationErrorMessages.SanctionTerm, MessageType.Erratum)
        End If

        If Me.ClaimDueDate.HasValue AndAlso Me.NotificationDate.HasValue Then
            ' The claim due date must fall strictly after the notification date. Equal dates fail,
            ' and the check is skipped when either date is empty.
            If Me.ClaimDueDate <= Me.NotificationDate Then
                Me.AddValidationError("Appeal", StringTable.CaseFile.ValidationErrorMessages.ClaimDateLessThanNotificationDate, MessageType.Erratum)
            End If
        End If

        If Me.ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function



#End Region

End Class
