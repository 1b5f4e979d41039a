' Backs a popup that edits one staff education record, either an existing StaffEducation or a new
' one for a given user ID. Edited values live in private fields and reach the model only in Save.
' Setters mark the page dirty and validate their field. The dirty state combines this object's
' flag with the threaded-comments and scanning-dialog view models. Both save commands go through
' OnSave, which runs Validate and then Save. Save stores the comment thread, saves the model, may
' close a linked WIC task, and OnSave then raises RefreshUserEducations so the owner can reload.
Imports System.Collections.ObjectModel
Imports Tormevo.Model

Public Class UserEducationDetails
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private m_StaffEducationStatusID As Integer
    Private m_Description As String
    Private m_StartDate As Nullable(Of Date)
    Private m_CompletionDate As Nullable(Of Date)
    Private m_Hours As Nullable(Of Integer)
    Private m_CommentThreadID As Nullable(Of Integer)
    Private m_SelectedStatus As Lookup.StaffEducationStatus
    ''' <summary>
    ''' Starts True and is changed only through IsDeleteEnabled.
    ''' </summary>
    Private m_IsDeleteEnabled As Boolean = True
    Private m_ModelEducation As StaffEducation
    Private m_ScanningDialogsVM As New ScanningDialogsControlVM()
    Private m_AllowDetailsModification As Boolean = True
    ''' <summary>
    ''' Set only by the user-ID constructor and cleared after a successful save, so it picks the
    ''' create or update message just once.
    ''' </summary>
    Private m_IsNewEducation As Boolean = False
    Private m_AssociatedWICTask As WICTask

    Public Event RefreshUserEducations(UserEducationDetails As UserEducationDetails)
    Public Event WICTaskClosed()
    ''' <summary>
    ''' True only while OnSaveAndSubmit runs. It is passed to the model's Save and lets an
    ''' AdditionalInfoRequested task close. Save and OnSaveAndSubmit both reset it.
    ''' </summary>
    Private m_EducationInformationRequestComplete As Boolean = False

#Region "Constructors"
    ''' <summary>
    ''' Copies model values into the backing fields directly rather than through the setters, so
    ''' loading neither marks the page dirty nor runs validation.
    ''' </summary>
    Public Sub New(ByVal Education As StaffEducation)

        m_ModelEducation = Education
        m_CommentThreadID = ModelEducation.CommentThreadID
        m_StaffEducationStatusID = ModelEducation.StaffEducationStatusID
        m_Description = ModelEducation.Description
        m_StartDate = ModelEducation.StartDate
        m_CompletionDate = ModelEducation.CompletionDate
        m_Hours = ModelEducation.Hours
        ' Matches the stored status ID against the configured statuses; if none matches,
        ' SelectedStatus stays Nothing.
        m_SelectedStatus = Statuses.Where(Function(x) x.ID = StaffEducationStatusID).FirstOrDefault()
        Me.Initialize()

    End Sub

    ''' <summary>
    ''' A new record gets only its AppUserID and defaults to PendingApproval. Description and
    ''' StartDate start empty, so pre-save validation reports them until the user fills them in.
    ''' </summary>
    Public Sub New(ByVal AppUserID As Integer)
        m_ModelEducation = New StaffEducation()
        m_ModelEducation.AppUserID = AppUserID
        m_IsNewEducation = True
        m_SelectedStatus = Statuses.Where(Function(x) x.ID = StaffEducationStatus.PendingApproval).FirstOrDefault()
        Me.Initialize()
    End Sub

    Private Sub Initialize()
        Me.HelpLink = Help.Manage_Education
    End Sub

#End Region

#Region "Properties"

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property StaffEducationStatusID As Integer
        Get
            Return m_StaffEducationStatusID
        End Get
        Set(ByVal value As Integer)
            m_StaffEducationStatusID = value
            PageIsDirty = True
            RaisePropertyChanged("StaffEducationStatusID")
        End Set
    End Property

    ''' <summary>
    ''' Every read builds a new collection of newly wrapped status objects from
    ''' Configuration.Current, so items from two reads are distinct instances.
    ''' </summary>
    Public ReadOnly Property Statuses As ObservableCollection(Of Lookup.StaffEducationStatus)
        Get
            Return New ObservableCollection(Of Lookup.StaffEducationStatus)(Configuration.Current.StaffEducationStatuses.Select(Function(x) New Lookup.StaffEducationStatus(x)))
        End Get
    End Property

    Public Property SelectedStatus As Lookup.StaffEducationStatus
        Get
            Return m_SelectedStatus
        End Get
        Set(ByVal value As Lookup.StaffEducationStatus)
            m_SelectedStatus = value
            PageIsDirty = True
            Validate("SelectedStatus")
            ' AdditionalInfoRequestMode depends on the selected status, so it is announced here as
            ' well.
            RaisePropertyChanged("SelectedStatus", "AdditionalInfoRequestMode")
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
            PageIsDirty = True
            Validate("Description")
            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property StartDate As Nullable(Of Date)
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_StartDate = value
            PageIsDirty = True
            Validate("StartDate")
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public Property CompletionDate As Nullable(Of Date)
        Get
            Return m_CompletionDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_CompletionDate = value
            PageIsDirty = True
            Validate("CompletionDate")
            RaisePropertyChanged("CompletionDate")
        End Set
    End Property

    Public Property Hours As Nullable(Of Integer)
        Get
            Return m_Hours
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_Hours = value
            PageIsDirty = True
            Validate("Hours")
            RaisePropertyChanged("Hours")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the editable fields, this does not mark the page dirty or validate.
    ''' </summary>
    Public Property CommentThreadID As Nullable(Of Integer)
        Get
            Return m_CommentThreadID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_CommentThreadID = value
            RaisePropertyChanged("CommentThreadID")
        End Set
    End Property

    Public Property IsDeleteEnabled As Boolean
        Get
            Return Me.m_IsDeleteEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsDeleteEnabled = value
            RaisePropertyChanged("IsDeleteEnabled")
        End Set
    End Property

    Public ReadOnly Property IsAuthorizedForApproval As Boolean
        Get
            ' Evaluated on every read, so a change in the user's permissions shows up the next
            ' time a binding refreshes.
            Return SecurityManager.HasAccess(AppPermission.ApproveEducation, True)
        End Get
    End Property

    Public Property AllowDetailsModification As Boolean
        Get
            Return Me.m_AllowDetailsModification
        End Get
        Set(ByVal value As Boolean)
            Me.m_AllowDetailsModification = value
            ' Also re-announces IsAuthorizedForApproval so bindings that combine the two
            ' re-evaluate.
            RaisePropertyChanged("AllowDetailsModification", "IsAuthorizedForApproval")
        End Set
    End Property

    Public ReadOnly Property ModelEducation As StaffEducation
        Get
            Return m_ModelEducation
        End Get
    End Property

    Public Property AssociatedWICTask As WICTask
        Get
            Return m_AssociatedWICTask
        End Get
        Set(value As WICTask)
            m_AssociatedWICTask = value
            RaisePropertyChanged("AssociatedWICTask")
        End Set
    End Property

    ''' <summary>
    ''' Dirty if this object, the comments view model (once created) or the scanning dialogs are
    ''' dirty. Setting False also clears both children. Setting True only sets the base flag.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty OrElse (m_ThreadedCommentsVM IsNot Nothing AndAlso m_ThreadedCommentsVM.PageIsDirty) OrElse m_ScanningDialogsVM.PageIsDirty
        End Get
        Set(value As Boolean)
            If Not value Then
                If Not m_ThreadedCommentsVM Is Nothing Then
                    m_ThreadedCommentsVM.PageIsDirty = False
                End If
                m_ScanningDialogsVM.PageIsDirty = False
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' True only when details can be modified, the user cannot approve, and a status is selected
    ''' whose ID equals InformationRequested. For example, a non-approver viewing an
    ''' InformationRequested record with modification allowed gets True; an approver always gets
    ''' False.
    ''' </summary>
    Public ReadOnly Property AdditionalInfoRequestMode As Boolean
        Get
            Return If(AllowDetailsModification AndAlso Not IsAuthorizedForApproval AndAlso m_SelectedStatus IsNot Nothing, m_SelectedStatus.LookupBaseModel.ID = CInt(StaffEducationStatus.Lookup.InformationRequested), False)
        End Get
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Saves without the submit flag. Each read returns a new RelayCommand, and the command is
    ''' disabled while the page is read-only.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Same as BPSaveCommand but goes through OnSaveAndSubmit, so the model save and WIC task
    ''' closing see the submit flag.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveAndSubmit, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    ''' <summary>
    ''' Enabled once the model holds at least one scanned document.
    ''' </summary>
    Public ReadOnly Property IsScannedDocumentListButtonEnabled As Boolean
        Get
            Return m_ModelEducation.ScannedDocuments.Count > 0
        End Get
    End Property

    Public ReadOnly Property ScanCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnScan, Function() SecurityManager.HasUpdateAccess(AppPermission.ManageEducation))
        End Get
    End Property


    Public ReadOnly Property ScannedDocumentListCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnScannedDocumentList, Function() SecurityManager.HasAccess(AppPermission.ManageEducation, IsScannedDocumentListButtonEnabled))
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Hides this popup while the scanner dialog is open; each dialog callback shows it again.
    ''' </summary>
    Private Sub OnScan(ByVal param As Object)
        ShowPopup = False
        m_ScanningDialogsVM.AppPermissionCode = AppPermission.ManageEducation
        m_ScanningDialogsVM.OpenScannerDialog(m_ModelEducation.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, AddressOf OnCancelButtonPressed)
    End Sub

    ''' <summary>
    ''' A scan adds to the model's document list, so the list button state is re-announced and the
    ''' page is marked dirty.
    ''' </summary>
    Private Sub OnScannerSaveButtonPressed()
        ShowPopup = True
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
        Me.PageIsDirty = True
    End Sub

    Private Sub OnScannedDocumentList(ByVal param As Object)

        ShowPopup = False
        m_ScanningDialogsVM.AppPermissionCode = AppPermission.ManageEducation
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_ModelEducation.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, AddressOf OnCancelButtonPressed)

    End Sub

    ''' <summary>
    ''' Unlike the scanner callback, this does not mark the page dirty itself. Any change is tracked
    ''' through the scanning view model's own PageIsDirty.
    ''' </summary>
    Private Sub OnScannedDocumentListSaveButtonPressed()
        ShowPopup = True
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub
    Private Sub OnCancelButtonPressed()
        ShowPopup = True
    End Sub

    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Created lazily on first read, either bound to the model's existing thread ID or empty.
    ''' Handlers are attached only at creation, so each event is subscribed once.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If m_ModelEducation.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_ModelEducation.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Writes the combined dirty value back through the setter. Because the comments child is known
    ''' to be clean here, the value comes from this object's base flag or the scanning dialogs.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If Not m_ThreadedCommentsVM Is Nothing AndAlso Not m_ThreadedCommentsVM.PageIsDirty Then
            PageIsDirty = PageIsDirty
        End If
    End Sub

#Region "Save"
    ''' <summary>
    ''' Does nothing but post a message when nothing is dirty. If validation fails, the popup stays
    ''' open with the error summary. An exception during Save is caught and reported, and the page
    ''' stays dirty and open so the user can retry.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        If PageIsDirty Then
            If Validate() Then
                Try
                    Me.Save()
                    ' Cleared before the message and event so a later cancel does not prompt, and
                    ' the owner sees a clean record.
                    Me.PageIsDirty = False

                    If m_IsNewEducation Then
                        PostStatusMessage(StringTable.StaffEducation.InformationalMessages.EducationCreate)
                    Else
                        PostStatusMessage(StringTable.StaffEducation.InformationalMessages.EducationUpdate)
                    End If

                    m_IsNewEducation = False
                    RaiseEvent RefreshUserEducations(Me)
                    ShowPopup = False
                Catch ex As Exception
                    PostStatusMessage(StringTable.StaffEducation.InformationalMessages.ErrorSaving)
                End Try
            End If
        Else
            PostStatusMessage(StringTable.ManageStaffTraining.InformationalMessages.NoDataChange)
        End If
    End Sub

    ''' <summary>
    ''' The flag wraps only this one OnSave call. OnSave catches save exceptions, so the reset after
    ''' it runs even when saving fails.
    ''' </summary>
    Private Sub OnSaveAndSubmit(ByVal param As Object)
        m_EducationInformationRequestComplete = True
        OnSave(Nothing)
        m_EducationInformationRequestComplete = False
    End Sub

    ''' <summary>
    ''' Reassigning a field through its own setter runs that field's validation for fields the user
    ''' never touched. For example, a new record with no description gets the DescriptionEmpty
    ''' error. As a side effect, each reassignment marks the page dirty. Hours has no rule and is
    ''' not included.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("Description") Then
            Me.Description = m_Description
        End If

        If Not HasBeenValidated("SelectedStatus") Then
            Me.SelectedStatus = m_SelectedStatus
        End If

        If Not HasBeenValidated("StartDate") Then
            Me.StartDate = m_StartDate
        End If

        If Not HasBeenValidated("CompletionDate") Then
            Me.CompletionDate = m_CompletionDate
        End If

    End Sub

    ''' <summary>
    ''' Clears every error before re-running the untouched-field checks, so errors from earlier
    ''' edits that were since corrected do not linger.
    ''' </summary>
    Public Function Validate() As Boolean

        ClearAllValidationErrors()
        CheckPreSaveValidation()
        Me.IsValidationErrorSummaryVisible = Not Me.IsValid

        Return Me.IsValid

    End Function

    ''' <summary>
    ''' Clears only this field's errors before re-checking it. Status is required only for users who
    ''' can approve. The completion date is checked only when both dates are present, so a
    ''' completion date one day before the start date fails, while a missing completion date passes.
    ''' </summary>
    Private Sub Validate(ByVal param As String)
        ClearValidationErrors(param)

        Select Case param
            Case "Description"
                If (String.IsNullOrEmpty(Description)) Then AddValidationError("Description", StringTable.StaffEducation.ValidationErrorMessages.DescriptionEmpty, MessageType.Erratum)

            Case "SelectedStatus"
                If IsAuthorizedForApproval AndAlso m_SelectedStatus Is Nothing Then AddValidationError("SelectedStatus", StringTable.StaffEducation.ValidationErrorMessages.Status, MessageType.Erratum)

            Case "StartDate"
                If Not m_StartDate.HasValue Then AddValidationError("StartDate", StringTable.StaffEducation.ValidationErrorMessages.StartDate, MessageType.Erratum)

            Case "CompletionDate"
                If m_StartDate.HasValue AndAlso m_CompletionDate.HasValue AndAlso m_CompletionDate < m_StartDate Then
                    AddValidationError("CompletionDate", StringTable.StaffEducation.ValidationErrorMessages.InValidComletionDate, MessageType.Erratum)
                End If
        End Select

        ' Raised after the check so bindings re-read the value and its updated errors.
        RaisePropertyChanged(param)
    End Sub

    ''' <summary>
    ''' Precondition: StartDate has a value, because .Value would throw otherwise. OnSave guarantees
    ''' this through Validate.
    ''' </summary>
    Public Sub Save()

        ' Reading the property rather than the field creates the comments view model if needed, so
        ' the field is non-null for the second operand. The thread is saved first so a newly
        ' created thread ID is on the model before the model is saved.
        If ThreadedCommentsVM.PageIsDirty AndAlso m_ThreadedCommentsVM.SaveCommentThread(False) Then
            m_ModelEducation.CommentThreadID = m_ThreadedCommentsVM.CommentThreadID
        End If

        ' Captured before the selected status overwrites it, so the AdultWaiverRenewal rule below
        ' can detect a status change.
        Dim originalStatus As Integer = m_ModelEducation.StaffEducationStatusID

        m_ModelEducation.StartDate = m_StartDate.Value
        m_ModelEducation.CompletionDate = m_CompletionDate
        m_ModelEducation.Hours = m_Hours
        ' With no selected status, the model keeps its existing status ID.
        If m_SelectedStatus IsNot Nothing Then
            m_ModelEducation.StaffEducationStatusID = m_SelectedStatus.ID
        End If
        m_ModelEducation.Description = m_Description

        ' The model is replaced by the object Save returns, and the task check below uses its ID
        ' and status.
        m_ModelEducation = m_ModelEducation.Save(m_EducationInformationRequestComplete)

        ' Only an open task linked to this record is considered. It closes for a
        ' HistoricalAdwAdjustment task; for AdditionalInfoRequested when submitted through
        ' SaveCommand; for ReviewPendingApprovalEducation once the status is no longer
        ' PendingApproval; and for AdultWaiverRenewal when the status changed or is Approved. For
        ' example, approving a record with a pending review task closes that task.
        If m_AssociatedWICTask IsNot Nothing AndAlso m_AssociatedWICTask.WICTaskStatusID <> DimWICTaskStatusEnum.Closed AndAlso m_AssociatedWICTask.StaffEducationID = m_ModelEducation.ID Then

            If m_AssociatedWICTask.WICTaskTypeID = DimWICTaskTypeEnum.HistoricalAdwAdjustment OrElse
                   (m_AssociatedWICTask.WICTaskTypeID = DimWICTaskTypeEnum.AdditionalInfoRequested AndAlso m_EducationInformationRequestComplete) OrElse
                   (m_AssociatedWICTask.WICTaskTypeID = DimWICTaskTypeEnum.ReviewPendingApprovalEducation AndAlso m_ModelEducation.StaffEducationStatusID <> StaffEducationStatus.PendingApproval) OrElse
                   (m_AssociatedWICTask.WICTaskTypeID = DimWICTaskTypeEnum.AdultWaiverRenewal AndAlso (m_ModelEducation.StaffEducationStatusID <> originalStatus OrElse m_ModelEducation.StaffEducationStatusID = StaffEducationStatus.Approved)) Then

                m_AssociatedWICTask.WICTaskStatusID = DimWICTaskStatusEnum.Closed
                m_AssociatedWICTask.CompletionDate = TormevoDate.Today
                WICTask.AddOrUpdateWICTask(m_AssociatedWICTask)

                RaiseEvent WICTaskClosed()
            End If

        End If
        ' Reset here as well so a later plain Save call does not carry the flag.
        m_EducationInformationRequestComplete = False
    End Sub
#End Region

    ''' <summary>
    ''' When dirty, asks the user whether to save; otherwise it closes immediately and clears any
    ''' child dirty flags.
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        If PageIsDirty Then
            Me.ShowMessageBox(StringTable.GeneralCancelMessage, "Save Changes?", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning, AddressOf OnCancelConfirm, False)
        Else
            PageIsDirty = False
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' Yes closes the popup only if OnSave succeeds. No discards by clearing dirty state and
    ''' closing. Cancel leaves everything open and unchanged.
    ''' </summary>
    Private Sub OnCancelConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            PageIsDirty = False
            ShowPopup = False
        End If
    End Sub


#End Region

End Class
