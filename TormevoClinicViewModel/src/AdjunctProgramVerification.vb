' Two view models live here. AdjunctProgramVerification runs a popup that verifies an individual's
' participation in an adjunct program in one of two ways: by accepting a chosen proof document
' through BPOkCommand, or by calling an external verification service on a background task through
' VerifyCommand. Either way, it writes the outcome into the IndividualAdjunctProgramItem and
' AdjunctDetailVM it shares with its caller, when those were supplied. It then tells the caller
' through its two events, and the caller may finish with WriteMedicaidVerificationRecord.
' CommentItem wraps a Comment model and keeps an original and a previous copy of its text, so
' edits can be detected against the loaded text and rolled back to the last save.
Imports Tormevo.DataSync.Framework.Navigation
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.Windows.Input


''' <summary>
''' Holds the popup state for one individual and one adjunct program. VerificationResult, ShowPopup
''' and WasCanceled are the values the caller reads back once the popup's events fire.
''' </summary>
Public Class AdjunctProgramVerification
    Inherits ViewModelBase

#Region "Constructors"
    ''' <summary>
    ''' The participation item is kept as a shared reference, so setting IsVerified on it later is
    ''' visible to the caller.
    ''' </summary>
    Public Sub New(ByVal IndividualID As Integer, ByVal ProgramID As Integer, ByRef AdjunctProgramParticipation As IndividualAdjunctProgramItem)
        MyBase.New()
        m_IndividualID = IndividualID
        m_AdjunctProgramID = ProgramID
        m_IndividualAdjunctProgramParticipation = AdjunctProgramParticipation
        WasCanceled = False
    End Sub

    ''' <summary>
    ''' Used when there is no participation item; verification then reaches only AdjunctDetail, and
    ''' only when a caller has assigned it.
    ''' </summary>
    Public Sub New(ByVal individualID As Integer, ByVal programID As Integer)
        MyBase.New()
        m_IndividualID = individualID
        m_AdjunctProgramID = programID
        WasCanceled = False
    End Sub



#End Region
#Region "Member Data"
    Private m_AdjunctProofDocument As Lookup.AdjunctProof
    Private m_ExternalProgramIdentifier As String
    Private m_IndividualID As Integer
    Private m_IndividualAdjunctProgramParticipation As IndividualAdjunctProgramItem
    Private m_AdjunctDetail As AdjunctDetailVM
    Private m_AdjunctProofs As List(Of Lookup.AdjunctProof)
    Private m_AdjunctProgramID As Integer
    Private m_ExternalVerificationResult As String
    Private m_ShowPopup As Boolean
    Private m_PopupTitle As String

#End Region
#Region "Properties"

    Public Property VerificationResult As Boolean = False

    ''' <summary>
    ''' Filters the configured proofs down to this program on first access and caches the list, so
    ''' later configuration changes are not picked up by this instance.
    ''' </summary>
    Public ReadOnly Property AdjunctProofs As List(Of Lookup.AdjunctProof)
        Get
            If m_AdjunctProofs Is Nothing Then
                m_AdjunctProofs = ConfigurationVM.AdjunctProofs.Where(Function(_Proof) _Proof.AdjunctProgramID = m_AdjunctProgramID).ToList
            End If

            Return m_AdjunctProofs
        End Get
    End Property

    ''' <summary>
    ''' Mirrors the selection into AdjunctDetail when one is attached and marks the page dirty,
    ''' which makes Cancel ask for confirmation. Its value decides OnVerify's outcome.
    ''' </summary>
    Public Property AdjunctProofDocument As Lookup.AdjunctProof
        Get
            Return m_AdjunctProofDocument
        End Get
        Set(value As Lookup.AdjunctProof)

            m_AdjunctProofDocument = value
            If (m_AdjunctDetail IsNot Nothing) Then
                m_AdjunctDetail.AdjunctProofDocument = m_AdjunctProofDocument
            End If
            PageIsDirty = True
        End Set
    End Property
    Public Property ExternalVerificationResult As String
        Get
            Return m_ExternalVerificationResult
        End Get
        Set(value As String)
            m_ExternalVerificationResult = value
            RaisePropertyChanged("ExternalVerificationResult")
        End Set
    End Property
    ''' <summary>
    ''' Mirrors into AdjunctDetail, marks the page dirty and clears any validation errors recorded
    ''' for this property. OnThreadedVerify sends it as the request's ProgramID, and
    ''' WriteMedicaidVerificationRecord stores it as the Medicaid number.
    ''' </summary>
    Public Property ExternalProgramIdentifier As String
        Get
            Return m_ExternalProgramIdentifier
        End Get
        Set(value As String)
            m_ExternalProgramIdentifier = value
            If (m_AdjunctDetail IsNot Nothing) Then
                m_AdjunctDetail.ExternalProgramIdentifier = m_ExternalProgramIdentifier
            End If
            PageIsDirty = True

            ClearValidationErrors("ExternalProgramIdentifier")
        End Set
    End Property

    Public ReadOnly Property MedicaidNumberMaxLength As Integer
        Get
            ' Takes the single threshold whose ID is 138 and converts its Value to an integer;
            ' SingleOrDefault throws if more than one threshold has that ID.
            Return Convert.ToInt32((WICElementThreshold.WICElementThresholds.Where(Function(_Item) _Item.ID = 138).SingleOrDefault()).Value)
        End Get
    End Property

    Private m_IndividualName As String
    Public ReadOnly Property IndividualName As String
        Get
            ' The name is looked up in the current family's living individuals and cached; a
            ' Nothing or empty cached value causes a fresh lookup on each access.
            If m_IndividualName Is Nothing OrElse m_IndividualName = String.Empty Then
                m_IndividualName = ParticipantServicesNavigationManager.Current.CurrentFamily.LivingIndividuals.Where(Function(_Individual) _Individual.ID = m_IndividualID).FirstOrDefault.FullName
            End If
            Return m_IndividualName
        End Get
    End Property

    Public ReadOnly Property IndividualID As Integer
        Get
            Return m_IndividualID
        End Get
    End Property

    Public ReadOnly Property AdjunctProgramID As Integer
        Get
            Return m_AdjunctProgramID
        End Get
    End Property
    Public Property AdjunctDetail As AdjunctDetailVM
        Get
            Return m_AdjunctDetail
        End Get
        Set(value As AdjunctDetailVM)
            m_AdjunctDetail = value
        End Set
    End Property
    Public Property WasCanceled As Boolean

    ''' <summary>
    ''' Setting this to False raises OnAdjunctVerificationPopupClosed as well as the change
    ''' notification, so every close path, OK or confirmed cancel, notifies listeners.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
            If Not value Then
                RaiseEvent OnAdjunctVerificationPopupClosed()
            End If
        End Set
    End Property

    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property

#End Region
#Region "Events"

    Public Event VerifySaveButtonPressed()
    Public Event OnAdjunctVerificationPopupClosed()

#End Region

#Region "Commands"
    ''' <summary>
    ''' Each access builds a new RelayCommand. OK can execute only while the page is not read-only.
    ''' </summary>
    Public ReadOnly Property BPOkCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnVerify, Function(a) Not Me.PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Public ReadOnly Property VerifyCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnVerifyExternal)
        End Get
    End Property
    ''' <summary>
    ''' Shows the loading state and hands OnThreadedVerify to StartAsynchronousTasks;
    ''' OnThreadedVerify clears IsPageLoading when it finishes.
    ''' </summary>
    Private Sub OnVerifyExternal(ByVal param As Object)
        IsPageLoading = True
        Dim StartInBackground = New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedVerify, Nothing)
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {StartInBackground})
    End Sub
    Private Sub OnThreadedVerify(ByVal Obj As Object)
        Dim _Individual As Individual
        ' The individual must be among the current family's living individuals, because First
        ' throws when nothing matches.
        _Individual = ParticipantServicesNavigationManager.Current.CurrentFamily.LivingIndividuals.Where(Function(_Ind As Individual) _Ind.ID = m_IndividualID).First()
        Dim _AdjunctProgram As AdjunctProgram
        _AdjunctProgram = AdjunctProgram.GetByID(m_AdjunctProgramID)
        Dim response As AdjunctProgramVerificationResponse
        Dim request As AdjunctProgramVerificationCriteria
        request = New AdjunctProgramVerificationCriteria
        request.ProgramID = ExternalProgramIdentifier
        request.ClinicID = Tormevo.Model.Clinic.Current.ID
        request.CountyID = Tormevo.Model.Clinic.Current.CurrentPhysicalAddress.CountyID
        request.IndividualId = _Individual.ID
        request.ParticipantID = _Individual.ParticipantID.ToString
        request.ProgramName = _AdjunctProgram.ProgramName
        request.IsMedicaid = _AdjunctProgram.IsMedicaid
        request.MedicaidNumber = _Individual.MedicaidNumber
        request.SSN = _Individual.SSN
        request.FirstName = _Individual.FirstName
        request.MiddleName = _Individual.MiddleName
        request.LastName = _Individual.LastName
        request.DateOfBirth = _Individual.DateOfBirth
        ' A woman is sent as Female; anyone else is cast to Child, and the child's own Gender is
        ' used.
        request.Gender = If(_Individual.IsWoman, Gender.Female, CType(_Individual, Child).Gender)
        request.AppUserName = AppUser.LoggedInUser.UserName
        response = Tormevo.Model.AdjunctDetail.VerifyExternalAdjunctProgramParticipation(request)
        ' The result is preset to failure with the communication-error message, so a Nothing
        ' response, and the Result 3 case that changes nothing, both leave that message on screen.
        Me.VerificationResult = False
        ExternalVerificationResult = StringTable.AdjunctContact.InformationMessages.CommError
        If response IsNot Nothing Then
            Select Case response.Result
                ' Only this branch sets VerificationResult to True and marks the participation
                ' item verified; the other handled results mark only AdjunctDetail as unverified.
                Case 1 ' Enrolled
                    If m_IndividualAdjunctProgramParticipation IsNot Nothing Then
                        m_IndividualAdjunctProgramParticipation.IsVerified = True
                    End If
                    If m_AdjunctDetail IsNot Nothing Then
                        m_AdjunctDetail.IsVerified = True
                        m_AdjunctDetail.VerificationDate = TormevoDateTime.Now
                        m_AdjunctDetail.VerifiedByAppUserID = AppUser.LoggedInUser.ID
                    End If
                    Me.VerificationResult = True
                    ExternalVerificationResult = StringTable.AdjunctContact.InformationMessages.Enrolled
                Case 2 'Not Enrolled
                    'Set Adjunct verifcation parameters but return warning message
                    If m_AdjunctDetail IsNot Nothing Then
                        m_AdjunctDetail.IsVerified = False
                        m_AdjunctDetail.VerificationDate = TormevoDateTime.Now
                        m_AdjunctDetail.VerifiedByAppUserID = AppUser.LoggedInUser.ID
                    End If
                    ExternalVerificationResult = StringTable.AdjunctContact.InformationMessages.NotEnrolled
                Case 0 'Unknown - partial match on verification parameters or uknown outcome
                    If m_AdjunctDetail IsNot Nothing Then
                        m_AdjunctDetail.IsVerified = False
                        m_AdjunctDetail.VerificationDate = TormevoDateTime.Now
                        m_AdjunctDetail.VerifiedByAppUserID = AppUser.LoggedInUser.ID
                    End If
                    ' The service's Description is shown when present, and the generic unknown
                    ' message is used otherwise.
                    ExternalVerificationResult = If(response.Description IsNot Nothing, response.Description, StringTable.AdjunctContact.InformationMessages.Unknown)
                Case 3 ' communication error - service is probably down so we do not show this to the user and do as if there were never a verification attempt made
                Case Else ' the program is implementing this function but no meaning to the returned synonymn is defined - this is unacceptable - default to CommError if there is ever an error
                    If m_AdjunctDetail IsNot Nothing Then
                        m_AdjunctDetail.IsVerified = False
                        m_AdjunctDetail.VerificationDate = TormevoDateTime.Now
                        m_AdjunctDetail.VerifiedByAppUserID = AppUser.LoggedInUser.ID
                    End If
                    ' The description is used only when it has non-whitespace content; for
                    ' example, a Result of 7 with Description "   " falls back to the
                    ' communication-error message.
                    ExternalVerificationResult = If(response.Description IsNot Nothing AndAlso Not String.IsNullOrEmpty(response.Description) AndAlso Not String.IsNullOrWhiteSpace(response.Description), response.Description, StringTable.AdjunctContact.InformationMessages.CommError)
            End Select
        End If
        IsPageLoading = False
    End Sub
    ''' <summary>
    ''' Verification by document succeeds only if a proof document is selected. Without one,
    ''' VerificationResult is False and nothing is marked verified.
    ''' </summary>
    Private Sub OnVerify(ByVal param As Object)
        If m_AdjunctProofDocument IsNot Nothing Then
            If m_IndividualAdjunctProgramParticipation IsNot Nothing Then
                m_IndividualAdjunctProgramParticipation.IsVerified = True
            End If
            If m_AdjunctDetail IsNot Nothing Then
                m_AdjunctDetail.IsVerified = True
            End If
            Me.VerificationResult = True
        Else
            Me.VerificationResult = False
        End If

        ' The popup is closed first, which raises OnAdjunctVerificationPopupClosed, and
        ' VerifySaveButtonPressed follows, so listeners see the close before the save notice.
        ShowPopup = False
        RaiseEvent VerifySaveButtonPressed()
        ' The code modules that interact with the popup in the view will take care of this - as we do not want to flash the screen as it redraws

    End Sub

    ''' <summary>
    ''' Builds one MedicaidVerification record for today's date, with both eligibility dates set to
    ''' today, and saves it through MedicaidVerification.WriteVerificationRecord.
    ''' </summary>
    Public Sub WriteMedicaidVerificationRecord()
        Dim record As New MedicaidVerification
        record.IndividualID = m_IndividualID
        record.VerifiedByAppUserID = AppUser.LoggedInUser.ID
        record.EligibilityFromDate = TormevoDate.Today
        record.EligibilityToDate = TormevoDate.Today

        ' A non-blank external identifier takes precedence, so the proof document ID is stored
        ' only when no identifier was entered; when neither exists, the record carries neither.
        If Not String.IsNullOrWhiteSpace(Me.ExternalProgramIdentifier) Then
            record.MedicaidNumber = Me.ExternalProgramIdentifier
        ElseIf AdjunctProofDocument IsNot Nothing Then
            record.lkAdjunctProofID = AdjunctProofDocument.ID
        End If

        ' The response ID is 1 when VerificationResult is True and 2 otherwise, so run OnVerify or
        ' the external check before calling this.
        If VerificationResult Then record.ctMedicaidVerificationResponseID = 1 Else record.ctMedicaidVerificationResponseID = 2
        MedicaidVerification.WriteVerificationRecord(record)

    End Sub

    ''' <summary>
    ''' WasCanceled ends up True only on a clean page or after the user answers No. While the
    ''' Yes/No/Cancel prompt is open it stays False.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' If we have made changes show the message box and confirm
        WasCanceled = True
        If PageIsDirty Then
            WasCanceled = False
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ' A clean page skips the prompt by passing a synthetic No result straight to the
            ' confirmation handler.
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub
    ''' <summary>
    ''' Yes runs the OK command, so the outcome depends on the selected proof document. No closes as
    ''' an unverified cancel. Cancel matches neither branch, so the popup stays open and WasCanceled
    ''' stays False.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            BPOkCommand.Execute(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            Me.VerificationResult = False
            Me.ShowPopup = False
            WasCanceled = True
        End If

    End Sub

#End Region
End Class



''' <summary>
''' Wraps one Comment for display and editing. Editability comes from CanEditArchivedItem, IsNew and
''' the comment's creator. Text changes are measured against OriginalCommentText, and CancelEdit
''' rolls back to PreviousCommentText.
''' </summary>
Public Class CommentItem
    Inherits NotifyPropertyChangedBase

#Region "Fields"

    Dim m_Comment As Tormevo.Model.Comment
    ''' <summary>
    ''' Baseline for HasBeenEdited, captured at construction or in ResetAndRecheckStatus, and only
    ''' while the item is editable.
    ''' </summary>
    Dim m_OriginalCommentText As String
    ''' <summary>
    ''' Text as of the last non-blank Save; CancelEdit restores it.
    ''' </summary>
    Dim m_PreviousCommentText As String
    Dim m_IsInEditMode As Boolean
    Dim m_CanEditArchivedItem As Boolean = False

#End Region

#Region "Properties"

    Public Property CanEditArchivedItem As Boolean
        Get
            Return m_CanEditArchivedItem
        End Get
        Set(value As Boolean)
            m_CanEditArchivedItem = value

            ' Turning the flag off leaves edit mode on an existing comment. A new comment keeps
            ' its edit state.
            If Not value And Not IsNew Then IsInEditMode = False

            RaisePropertyChanged("CanEditArchivedItem", "IsEditable")
        End Set
    End Property

    Public ReadOnly Property Comment As Tormevo.Model.Comment
        Get
            Return m_Comment
        End Get
    End Property

    Public ReadOnly Property CommentID As Integer
        Get
            Return m_Comment.ID
        End Get
    End Property

    Public ReadOnly Property CommentThreadID As Integer
        Get
            Return m_Comment.CommentThreadID
        End Get
    End Property

    Public ReadOnly Property CommentTrackingID As String
        Get
            Return m_Comment.CommentTrackingID
        End Get
    End Property

    Public Property IsActive As Boolean
        Get
            Return m_Comment.IsActive
        End Get
        Set(value As Boolean)
            m_Comment.IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public ReadOnly Property UserName As String
        Get
            Return m_Comment.CreatedBy
        End Get
    End Property

    Public Property CommentDate As DateTime
        Get
            Return m_Comment.CommentDate
        End Get
        Private Set(value As DateTime)
            m_Comment.CommentDate = value
            RaisePropertyChanged("CommentDate")
        End Set
    End Property

    Public ReadOnly Property OriginalCommentText As String
        Get
            Return m_OriginalCommentText
        End Get
    End Property

    Public ReadOnly Property PreviousCommentText As String
        Get
            Return m_PreviousCommentText
        End Get
    End Property

    Public Property CommentText As String
        Get
            Return m_Comment.Content
        End Get
        Set(value As String)
            m_Comment.Content = value
            RaisePropertyChanged("CommentText", "HasBeenEdited")
        End Set
    End Property

    ''' <summary>
    ''' With CanEditArchivedItem on, only a new comment is editable, whoever created it. Otherwise
    ''' only the comment's creator may edit it, and no one may when no user is logged in.
    ''' </summary>
    Public ReadOnly Property IsEditable As Boolean
        Get
            If CanEditArchivedItem Then
                Return IsNew
            Else
                Return AppUser.LoggedInUser IsNot Nothing AndAlso m_Comment.CreatedByAppUserID = AppUser.LoggedInUser.ID
            End If
        End Get
    End Property

    ''' <summary>
    ''' The getter reports False for an item that is not editable, whatever the stored flag is, and
    ''' the setter ignores writes in that case.
    ''' </summary>
    Public Property IsInEditMode As Boolean
        Get
            If Not IsEditable Then Return False

            Return m_IsInEditMode
        End Get
        Set(value As Boolean)
            If Not IsEditable Then Exit Property

            m_IsInEditMode = value
            RaisePropertyChanged("IsInEditMode", "CanInitiateEdit")
        End Set
    End Property

    Public ReadOnly Property CanInitiateEdit As Boolean
        Get
            Return IsEditable AndAlso Not m_IsInEditMode
        End Get
    End Property

    ''' <summary>
    ''' A comment counts as new until it has a tracking ID. That ID is empty on a comment built by
    ''' the parameterless constructor.
    ''' </summary>
    Public ReadOnly Property IsNew As Boolean
        Get
            Return String.IsNullOrEmpty(m_Comment.CommentTrackingID)
        End Get
    End Property

    ''' <summary>
    ''' Never True for a new comment. For an existing editable one, it compares the current text
    ''' with the original as XAML documents through CompareDocumentXamls rather than as plain
    ''' strings.
    ''' </summary>
    Public ReadOnly Property HasBeenEdited As Boolean
        Get
            Return Not IsNew AndAlso IsEditable AndAlso Not IsCommentTextSameAsOriginal
        End Get
    End Property

    Public ReadOnly Property IsCommentTextSameAsPrevious As Boolean
        Get
            Return Tormevo.Framework.Xaml.CompareDocumentXamls(Me.CommentText, Me.PreviousCommentText)
        End Get
    End Property

    Public ReadOnly Property IsCommentTextSameAsOriginal As Boolean
        Get
            Return Tormevo.Framework.Xaml.CompareDocumentXamls(Me.CommentText, Me.OriginalCommentText)
        End Get
    End Property

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' Starts a new, active comment dated now and owned by the logged-in user. That user must be
    ''' logged in, since its ID is read directly. Original and previous text stay Nothing.
    ''' </summary>
    Public Sub New()
        m_Comment = New Tormevo.Model.Comment
        With m_Comment
            .IsActive = True
            .CommentDate = TormevoDateTime.Now
            .CreatedByAppUserID = AppUser.LoggedInUser.ID
            .CreatedByAppUser = AppUser.LoggedInUser
        End With

        m_IsInEditMode = False
    End Sub

    Public Sub New(comment As Tormevo.Model.Comment)

        ' A null comment is rejected at once, because every property reads through m_Comment.
        If comment Is Nothing Then Throw New ArgumentNullException("comment")

        m_Comment = comment
        m_IsInEditMode = False

        ' Baselines are captured only for editable comments; for other comments they stay Nothing.
        If IsEditable Then
            m_OriginalCommentText = m_Comment.Content
            m_PreviousCommentText = m_Comment.Content
        End If
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Only non-blank text becomes the new rollback point. The comment date is refreshed only for a
    ''' comment that already has a tracking ID. The original baseline is left alone, so
    ''' HasBeenEdited still compares against the loaded text.
    ''' </summary>
    Public Sub Save()
        If Not String.IsNullOrWhiteSpace(CommentText) Then
            Me.m_PreviousCommentText = CommentText
            If Not String.IsNullOrEmpty(CommentTrackingID) Then Me.CommentDate = TormevoDateTime.Now
        End If
        If HasBeenEdited Then RaisePropertyChanged("HasBeenEdited")

    End Sub

    ''' <summary>
    ''' Restores the last saved text and leaves edit mode. On a new comment that was never saved
    ''' with text, the text becomes Nothing.
    ''' </summary>
    Public Sub CancelEdit()
        Me.CommentText = m_PreviousCommentText
        Me.IsInEditMode = False
        RaisePropertyChanged("HasBeenEdited")
    End Sub

    ''' <summary>
    ''' Call this once the comment has been persisted: it re-baselines both copies of the text to
    ''' the current content and raises IsNew, since a tracking ID may have been assigned meanwhile.
    ''' </summary>
    Public Sub ResetAndRecheckStatus()
        If IsEditable Then
            Me.m_OriginalCommentText = m_Comment.Content
            Me.m_PreviousCommentText = m_Comment.Content
            RaisePropertyChanged("IsNew", "HasBeenEdited")
        End If
    End Sub

#End Region 'Methods

End Class
