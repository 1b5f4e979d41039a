' Collects a close date, an assessment and threaded comments for one investigation, then writes
' them onto that investigation and saves it. The constructor stores the investigation, and
' Initialize defaults the date to today and loads the assessment list. Cancel asks for
' confirmation only when the page is dirty and editable. Yes on that prompt runs the same close
' path as the close command, and No hides the popup and raises CancelButtonPressed. Closing
' validates, saves the comment thread, stores its ID when that save succeeds, saves the
' investigation, publishes a status message and raises CloseButtonPressed.
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Events

Public Class InvestigationClosePopup
    Inherits ViewModelBase


    Private m_Vendor As New Tormevo.Model.Vendor

    ''' <summary>
    ''' Set from the constructor argument, then replaced by whatever Save returns in OnCloseCommand.
    ''' </summary>
    Private m_VendorInvestigation As New Tormevo.Model.Investigation

    Private _InvestigationClosePopup As InvestigationClosePopup

    Private _InvestigationAssessment As InvestigationAssessment
    Private _Comment As String
    ''' <summary>
    ''' Nullable so a cleared date picker can be detected; Validate reports an error when it is
    ''' Nothing.
    ''' </summary>
    Private _CloseDate As Date?


    ''' <summary>
    ''' Filled once by Initialize, which writes the auto-property's backing field directly, so no
    ''' change notification is raised.
    ''' </summary>
    Public Property InvestigationAssessments As IList(Of InvestigationAssessment)

    Public Property InvestigationAssessment As InvestigationAssessment
        Set(ByVal value As InvestigationAssessment)
            _InvestigationAssessment = value
            RaisePropertyChanged("InvestigationAssessment")
        End Set
        Get
            Return _InvestigationAssessment

        End Get
    End Property
    Public Property Comment As String
        Set(ByVal value As String)
            _Comment = value
            RaisePropertyChanged("Comment")
        End Set
        Get
            Return _Comment
        End Get
    End Property
    Public Property CloseDate As Date?

        Set(ByVal value As Date?)
            _CloseDate = value
            RaisePropertyChanged("CloseDate")
        End Set
        Get
            Return _CloseDate

        End Get
    End Property
    Private _ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Set(ByVal value As Boolean)
            _ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
        Get
            Return _ShowPopup

        End Get
    End Property


    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Created on first read. It loads the investigation's existing thread when CommentThreadID has
    ''' a value, otherwise it starts an empty thread. The handlers are attached only at creation, so
    ''' each is attached once.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If m_VendorInvestigation.CommentThreadID IsNot Nothing Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Tormevo.Model.CommentThread With {.ID = m_VendorInvestigation.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If

                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Copies the comments view model's dirty state onto this popup after an add, edit or delete;
    ''' it can set the flag but never clears it.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(CommentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            If m_ThreadedCommentsVM.PageIsDirty Then PageIsDirty = True
        End If

    End Sub

    Public Sub New(ByRef _VendorInvestigation As Tormevo.Model.Investigation)

        m_VendorInvestigation = _VendorInvestigation

        Initialize()
    End Sub



    Public Event CancelButtonPressed()

    Public Event CloseButtonPressed()


    ''' <summary>
    ''' Each read returns a new RelayCommand wrapping OnCloseCommand.
    ''' </summary>
    Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseCommand)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelCommand)
        End Get
    End Property

    Private Sub OnCancelCommand(ByVal NavigateTo As Object)

        ' With nothing changed or a read-only page, no prompt is shown and the outcome is handled
        ' as if No were pressed.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If

    End Sub
    ''' <summary>
    ''' Any result other than Yes or No, such as Cancel, leaves the popup open and unchanged.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        If e.Result = MessageBoxResult.No Then
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnCloseCommand(Nothing)
        End If
    End Sub
    Private Sub OnCloseCommand(ByVal NavigateTo As Object)
        ' Errors from an earlier attempt are cleared first because Validate fails whenever
        ' ValidationErrors is non-empty.
        ClearAllValidationErrors()
        Dim commentSaveSuccess As Boolean = False
        If Validate() Then
            IsValidationErrorSummaryVisible = False

            ' Validate has already confirmed that CloseDate and InvestigationAssessment are not
            ' Nothing.
            m_VendorInvestigation.ClosedDate = CloseDate.Value
            m_VendorInvestigation.ctInvestigationAssessmentID = InvestigationAssessment.ID
            m_VendorInvestigation.ClosedByAppUserID = AppUser.LoggedInUser.ID

            ' The thread is saved before the investigation so its ID can be stored on the
            ' investigation; if this save fails, the investigation keeps its previous
            ' CommentThreadID.
            commentSaveSuccess = m_ThreadedCommentsVM.SaveCommentThread(False)
            If commentSaveSuccess Then

                m_VendorInvestigation.CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
            End If
            m_VendorInvestigation = m_VendorInvestigation.Save()
            Dim statusMessage As New StatusMessageEventArgs(StringTable.Investigation.InformationalMessages.SaveSuccess, StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(statusMessage)
            ShowPopup = False
            RaiseEvent CloseButtonPressed()

        Else
            IsValidationErrorSummaryVisible = True
            ' Marking the page dirty after a failed close makes a later cancel ask for
            ' confirmation.
            PageIsDirty = True
        End If

    End Sub

    Private Sub Initialize()
        m_Vendor = VendorShell.CurrentVendor

        CloseDate = TormevoDate.Today
        _InvestigationAssessments = ConfigurationVM.InvestigationAssessments
    End Sub

    ''' <summary>
    ''' Both checks run before the count is tested, so a missing date and a missing assessment are
    ''' reported together.
    ''' </summary>
    Private Function Validate() As Boolean
        If IsNothing(CloseDate) Then
            AddValidationError("CloseDate", StringTable.Investigation.ValidationErrorMessages.CloseDate, MessageType.Erratum)
        End If
        If IsNothing(InvestigationAssessment) Then
            AddValidationError("InvestigationAssessment", StringTable.Investigation.ValidationErrorMessages.InvestigationAssessment, MessageType.Erratum)
        End If
        If ValidationErrors.Count > 0 Then
            Return False
        End If


        Return True
    End Function

End Class
