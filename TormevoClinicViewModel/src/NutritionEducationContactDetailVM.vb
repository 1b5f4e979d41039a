' Backs a popup for editing one stored nutrition education contact detail. The constructor copies
' the model's values into backing fields and picks a single UpdatedDate from the stored date that
' matches the current status. Changing the status or UpdatedDate re-runs the date and status rules
' and marks the page dirty. OK fills in any fields not yet validated, then builds a new model
' object, writes UpdatedDate back into the date slot for the status, saves the comment thread,
' persists the detail and raises OKButtonPressed. Cancel asks for confirmation only when there are
' unsaved edits. Comment edits reach the page's dirty flag through handlers on a lazily created
' ThreadedComments.
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.StringTable
Imports Tormevo.Clinic.ViewModel.StringTable.NutritionalEducation

Public Class NutritionEducationContactDetailVM
    Inherits ViewModelBase

#Region "Event"
    ''' <summary>
    ''' Raised only after a valid save in OnNECSOk, once ShowPopup has already been set to False, so
    ''' listeners see the popup closed.
    ''' </summary>
    Public Event OKButtonPressed()
#End Region


#Region "Properties"
    Public Property ProgramID As Integer
    Public Property NutritionEducationTopicMethodID As Integer
    Public Property NutritionEducationStatusID As Integer
    Public Property NutritionEducationTopicMethod As NutritionEducationTopicMethod
    ''' <summary>
    ''' The model passed to the parameterized constructor. It supplies the comment thread ID and the
    ''' fallback topic method ID on save, and it stays Nothing when the parameterless constructor is
    ''' used.
    ''' </summary>
    Public Property NutritionEducationContactDetailm As NutritionEducationContactDetail
    Public Property NutritionEducationContact As NutritionEducationContact
    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Created on first read, so the getter never returns Nothing. It opens the detail's existing
    ''' thread when one is recorded, otherwise an empty one. The Is Nothing guard means the three
    ''' handlers are attached only once.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If NutritionEducationContactDetailm IsNot Nothing AndAlso NutritionEducationContactDetailm.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = NutritionEducationContactDetailm.CommentThreadID.Value})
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
    ''' Only ever sets the page dirty, never clears it, so an edited comment keeps the page dirty
    ''' even if later changes would undo it.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            If m_ThreadedCommentsVM.PageIsDirty Then
                PageIsDirty = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Plain pass-through with no change notification. The save path takes the thread ID from
    ''' ThreadedCommentsVM instead of this property.
    ''' </summary>
    Public Property CommentThreadID As Integer?
        Get
            Return m_CommentThreadID
        End Get
        Set(value As Integer?)
            m_CommentThreadID = value
        End Set
    End Property

    Public Property IndividualName As String

    Private m_AppointmentDate As Date?
    Public Property AppointmentDate As Date?
        Get
            Return m_AppointmentDate
        End Get
        Set(value As Date?)
            m_AppointmentDate = value
        End Set
    End Property

    Private m_UpdatedDate As Date?
    ''' <summary>
    ''' The one date the user edits. Its meaning follows the status: Scheduled maps to
    ''' AppointmentDate, Missed to MissedDate, and every other status to CompletionDate.
    ''' </summary>
    Public Property UpdatedDate As Date?
        Get
            Return m_UpdatedDate
        End Get
        Set(value As Date?)
            m_UpdatedDate = value

            'Validation
            ' The status check records its date errors under UpdatedDate, so both fields are
            ' re-checked whenever either one changes.
            RequiredFieldValidation("NutritionEducationStatus")
            RequiredFieldValidation("UpdatedDate")
            PageIsDirty = True

            RaisePropertyChanged("UpdatedDate")
        End Set
    End Property


    Private m_NutritionEducationStatus As Lookup.NutritionEducationStatus
    ''' <summary>
    ''' Setting this re-runs both rule checks, because the date rules depend on which status is
    ''' chosen.
    ''' </summary>
    Public Property NutritionEducationStatus As Lookup.NutritionEducationStatus
        Get
            Return m_NutritionEducationStatus
        End Get
        Set(value As Lookup.NutritionEducationStatus)
            m_NutritionEducationStatus = value

            'Validation
            RequiredFieldValidation("NutritionEducationStatus")
            ' UpdatedDate is checked last. Its clearing step removes the date error that the
            ' status check just added, and its own check adds it back, so the date error is listed
            ' only once.
            RequiredFieldValidation("UpdatedDate")
            PageIsDirty = True

            RaisePropertyChanged("NutritionEducationStatus")
        End Set
    End Property

    Private m_CompletionDate As Date?
    Public Property CompletionDate As Date?
        Get
            Return m_CompletionDate
        End Get
        Set(value As Date?)
            m_CompletionDate = value
        End Set
    End Property

    Private m_MissedDate As Date?
    Public Property MissedDate As Date?
        Get
            Return m_MissedDate
        End Get
        Set(value As Date?)
            m_MissedDate = value
        End Set
    End Property

    Private m_ContactDetailID As Integer

    ''' <summary>
    ''' Sent to the save call both inside the new model object and as its second argument.
    ''' </summary>
    Public Property ContactDetailID As Integer
        Get
            Return m_ContactDetailID
        End Get
        Set(ByVal value As Integer)
            m_ContactDetailID = value
            RaisePropertyChanged("ContactDetailID")

        End Set
    End Property

    Private m_ContactID As Integer

    Public Property ContactID As Integer
        Get
            Return m_ContactID
        End Get
        Set(ByVal value As Integer)
            m_ContactID = value
            RaisePropertyChanged("ContactID")

        End Set
    End Property


    Private m_IndividualID As Integer

    Public Property IndividualID As Integer
        Get
            Return m_IndividualID
        End Get
        Set(ByVal value As Integer)
            m_IndividualID = value
            RaisePropertyChanged("IndividualID")

        End Set
    End Property

    Private m_Subject As String
    Public Property Subject As String
        Get
            Return m_Subject
        End Get
        Set(value As String)
            m_Subject = value
            RaisePropertyChanged("Subject")
        End Set
    End Property

    Private m_Type As String
    Public Property Type As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
            RaisePropertyChanged("Type")
        End Set
    End Property

    Private m_Method As String
    Public Property Method As String
        Get
            Return m_Method
        End Get
        Set(value As String)
            m_Method = value
            RaisePropertyChanged("Method")
        End Set
    End Property

    Private m_CommentThreadID As Integer?
    Private m_Description As String
    Public Property Description As String
        Get
            Return m_Description

        End Get
        Set(value As String)
            m_Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Drives whether the popup is open. It is set False by a successful OK, by Cancel on a clean
    ''' or read-only page, and by answering No to the prompt.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_Individual As Individual
    Public Property Individual As Individual
        Get
            Return m_Individual
        End Get
        Set(value As Individual)
            m_Individual = value
        End Set
    End Property

    Private m_VisibleComments As Boolean
    Public Property VisibleComments As Boolean
        Get
            Return m_VisibleComments
        End Get
        Set(value As Boolean)
            m_VisibleComments = value
            RaisePropertyChanged("VisibleComments")
        End Set
    End Property

    Private m_IsIndividualActive As Boolean
    ''' <summary>
    ''' Computed once in the constructor from the individual's program status and not updated
    ''' afterwards.
    ''' </summary>
    Public Property IsIndividualActive As Boolean
        Get
            Return m_IsIndividualActive
        End Get
        Set(value As Boolean)
            m_IsIndividualActive = value
            RaisePropertyChanged("IsIndividualActive")
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New
    End Sub
    ''' <summary>
    ''' Expects a detail that has an Individual, because FullName, ID, WicStatus and Application are
    ''' read from it without a null check. Fields are written through their backing variables, so
    ''' loading raises no validation and does not mark the page dirty.
    ''' </summary>
    Public Sub New(ByVal ObjNutritionEducationContactDetail As NutritionEducationContactDetail)
        NutritionEducationContactDetailm = ObjNutritionEducationContactDetail
        NutritionEducationContact = ObjNutritionEducationContactDetail.NutritionEducationContact
        Me.ContactID = ObjNutritionEducationContactDetail.NutritionEducationContactID
        Me.ContactDetailID = ObjNutritionEducationContactDetail.ID


        Individual = ObjNutritionEducationContactDetail.Individual
        Me.IndividualName = Individual.FullName
        Me.IndividualID = Individual.ID
        m_NutritionEducationStatus = New Lookup.NutritionEducationStatus(ObjNutritionEducationContactDetail.NutritionEducationStatus)

        Me.m_CompletionDate = ObjNutritionEducationContactDetail.CompletionDate
        Me.m_AppointmentDate = ObjNutritionEducationContactDetail.AppointmentDate
        Me.m_MissedDate = ObjNutritionEducationContactDetail.MissedDate

        ' Example: with status Missed and MissedDate 3/2, UpdatedDate starts as 3/2. Cancelled or
        ' any unlisted status falls through to CompletionDate, the same slot used on save.
        If m_NutritionEducationStatus.Name = ClassStatus.Scheduled Then
            m_UpdatedDate = ObjNutritionEducationContactDetail.AppointmentDate
        ElseIf m_NutritionEducationStatus.Name = ClassStatus.Missed Then
            m_UpdatedDate = ObjNutritionEducationContactDetail.MissedDate
        ElseIf m_NutritionEducationStatus.Name = ClassStatus.CompletedInapprpriate Then
            m_UpdatedDate = ObjNutritionEducationContactDetail.CompletionDate
        Else
            m_UpdatedDate = ObjNutritionEducationContactDetail.CompletionDate
        End If

        ' Subject and Description are filled only when a topic is attached. Otherwise they stay
        ' Nothing, and the success message is formatted with an empty subject.
        If ObjNutritionEducationContactDetail.NutritionEducationTopicMethod IsNot Nothing Then
            Me.NutritionEducationTopicMethod = ObjNutritionEducationContactDetail.NutritionEducationTopicMethod
            m_Method = ObjNutritionEducationContactDetail.NutritionEducationTopicMethod.Method.Name
            If ObjNutritionEducationContactDetail.NutritionEducationTopicMethod.NutritionEducationTopic IsNot Nothing Then
                Me.Subject = ObjNutritionEducationContactDetail.NutritionEducationTopicMethod.NutritionEducationTopic.Subject
                Me.Description = ObjNutritionEducationContactDetail.NutritionEducationTopicMethod.NutritionEducationTopic.Description
            End If
        End If
        ' Reading ThreadedCommentsVM here creates it. The comments area is shown only when the
        ' thread reports a positive ID.
        Me.VisibleComments = ThreadedCommentsVM IsNot Nothing AndAlso ThreadedCommentsVM.CommentThreadID > 0

        ' Only Active and ActiveExtended count as active; every other program status gives False.
        If Individual.WicStatus = WicStatus.Active Or Individual.WicStatus = WicStatus.ActiveExtended Then
            Me.IsIndividualActive = True
        Else
            Me.IsIndividualActive = False
        End If


    End Sub

#End Region

#Region "Relay Command"
    ''' <summary>
    ''' Each read returns a new RelayCommand. OK can run only when the page is not read-only, while
    ''' Cancel has no such condition.
    ''' </summary>
    Public ReadOnly Property NECS_OkCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNECSOk, Function() PageIsReadOnly <> True)
        End Get
    End Property
    Public ReadOnly Property NECS_CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNECSCancel)
        End Get
    End Property

    ''' <summary>
    ''' Validation runs first. If it fails, nothing is saved, the popup stays open and the error
    ''' summary is refreshed.
    ''' </summary>
    Private Sub OnNECSOk(ByVal param As Object)
        CheckPreSaveValidation()
        If IsValid Then
            UpdateSelectedClassStatus()
            ShowPopup = False
            RaiseEvent OKButtonPressed()
        Else
            ValidationSummaryVisibilityCheck()
        End If
    End Sub

    Private Sub UpdateSelectedClassStatus()
        ' A new model object is built instead of editing NutritionEducationContactDetailm.
        ' NutritionEducationContact is set to Nothing, so the contact is referenced by ID only.
        Dim ObjNutritionEducationContactDetail As New Model.NutritionEducationContactDetail
        ObjNutritionEducationContactDetail.NutritionEducationContact = Nothing
        ObjNutritionEducationContactDetail.NutritionEducationContactID = Me.ContactID
        ObjNutritionEducationContactDetail.ID = Me.ContactDetailID
        ' The constructor sets NutritionEducationTopicMethod only when the loaded detail has
        ' one; otherwise the loaded detail's stored ID is kept.
        If Me.NutritionEducationTopicMethod IsNot Nothing Then
            ObjNutritionEducationContactDetail.NutritionEducationTopicMethodID = Me.NutritionEducationTopicMethod.ID
        Else
            ObjNutritionEducationContactDetail.NutritionEducationTopicMethodID = NutritionEducationContactDetailm.NutritionEducationTopicMethodID
        End If


        ObjNutritionEducationContactDetail.NutritionEducationStatusID = Me.NutritionEducationStatus.ID

        ' All three stored dates are copied first, then the one matching the status is replaced.
        ' Example: Scheduled with AppointmentDate 5/1 and UpdatedDate 5/8 saves AppointmentDate
        ' 5/8 and keeps MissedDate and CompletionDate as loaded.
        ObjNutritionEducationContactDetail.AppointmentDate = Me.AppointmentDate
        ObjNutritionEducationContactDetail.MissedDate = Me.MissedDate
        ObjNutritionEducationContactDetail.CompletionDate = Me.CompletionDate

        If NutritionEducationStatus.Name = ClassStatus.Scheduled Then
            ObjNutritionEducationContactDetail.AppointmentDate = UpdatedDate
        ElseIf NutritionEducationStatus.Name = ClassStatus.Missed Then
            ObjNutritionEducationContactDetail.MissedDate = UpdatedDate
        ElseIf NutritionEducationStatus.Name = ClassStatus.CompletedInapprpriate Then
            ObjNutritionEducationContactDetail.CompletionDate = UpdatedDate
        Else
            ObjNutritionEducationContactDetail.CompletionDate = UpdatedDate
        End If

        ' The thread is saved before its ID is read on the next step. The getter guarantees
        ' ThreadedCommentsVM is not Nothing here.
        If ThreadedCommentsVM.PageIsDirty Then
            ThreadedCommentsVM.SaveCommentThread(False)
        End If

        ' When the thread has no positive ID, CommentThreadID stays at the new model's default.
        If ThreadedCommentsVM IsNot Nothing AndAlso ThreadedCommentsVM.CommentThreadID > 0 Then
            ObjNutritionEducationContactDetail.CommentThreadID = ThreadedCommentsVM.CommentThreadID
        End If

        ' The status is attached as a new lookup built from its ID, Name and DisplayOrder, not as
        ' the instance bound to the UI.
        ObjNutritionEducationContactDetail.NutritionEducationStatus = New Model.Lookup.NutritionEducationStatus() With {.ID = Me.NutritionEducationStatus.ID, .Name = Me.NutritionEducationStatus.Name, .DisplayOrder = Me.NutritionEducationStatus.DisplayOrder}

        Model.NutritionEducationContactDetail.SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail, Me.ContactDetailID)
        PostStatusMessage(String.Format(StringTable.NutritionalEducation.ClassStatus.TopicUpdateSuccess, Me.Subject))

    End Sub

    ''' <summary>
    ''' The prompt appears only when there are unsaved edits on an editable page. Otherwise the
    ''' popup closes without saving.
    ''' </summary>
    Private Sub OnNECSCancel(ByVal param As Object)
        If Me.PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' Yes takes the OK path, so the popup stays open if validation fails. No closes the popup and
    ''' clears the dirty flag. Cancel leaves everything as it is.
    ''' </summary>
    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            OnNECSOk(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ShowPopup = False
            Me.PageIsDirty = False
        End If
    End Sub
#End Region

#Region "Validation"

    ''' <summary>
    ''' Assigning each never-validated property its own value runs its setter and therefore its
    ''' checks. A side effect is that the page is marked dirty, so OK on an untouched page still
    ''' validates both fields.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("NutritionEducationStatus") Then
            Me.NutritionEducationStatus = m_NutritionEducationStatus
        End If
        If Not HasBeenValidated("UpdatedDate") Then
            Me.UpdatedDate = m_UpdatedDate
        End If
    End Sub

    ''' <summary>
    ''' Errors are cleared for this property only before being rebuilt. The date errors added by
    ''' ValidateClassStatus are keyed to UpdatedDate, so checking the status alone does not remove
    ''' them.
    ''' </summary>
    Private Sub RequiredFieldValidation(ByVal propertyName As String)
        ClearValidationErrors(propertyName)

        Select Case propertyName
            Case "NutritionEducationStatus"
                If String.Equals(propertyName, "NutritionEducationStatus") Then
                    If NutritionEducationStatus Is Nothing Then
                        AddValidationError("NutritionEducationStatus", ClassStatus.RequiredClassStatus, MessageType.Erratum)
                    Else
                        ValidateClassStatus()
                    End If
                End If
            Case "UpdatedDate"
                If String.Equals(propertyName, "UpdatedDate") Then
                    If Not UpdatedDate.HasValue Then
                        AddValidationError("UpdatedDate", ClassStatus.RequiredUpdateDate, MessageType.Erratum)
                    Else
                        ValidateClassStatus()
                    End If
                End If
        End Select
        ' The summary's visibility depends on the total error count across all properties, not
        ' just this one.
        ValidationSummaryVisibilityCheck()

        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Scheduled needs a date no earlier than today. Cancelled only needs a date no earlier than
    ''' the application date. Any other status needs a date no later than today and, failing that,
    ''' no earlier than the application date. All of these errors are filed under UpdatedDate.
    ''' </summary>
    Private Sub ValidateClassStatus()
        If NutritionEducationStatus IsNot Nothing AndAlso NutritionEducationStatus.Name = ClassStatus.Scheduled Then
            ' Only the date part is compared, so the time of day is ignored. "Today" comes from
            ' TormevoDate rather than the system clock.
            If UpdatedDate IsNot Nothing AndAlso UpdatedDate.Value.Date < Model.TormevoDate.Today.Date Then
                AddValidationError("UpdatedDate", String.Format(ClassStatus.greaterUpdateDate, NutritionEducationStatus.Name), MessageType.Erratum)
            End If
        ElseIf NutritionEducationStatus IsNot Nothing AndAlso NutritionEducationStatus.Name <> ClassStatus.Cancelled Then
            ' Example: if today is 6/10, Missed on 6/12 gives the future-date error. Because of
            ' the ElseIf, the application-date check is then skipped.
            If UpdatedDate IsNot Nothing AndAlso UpdatedDate.Value.Date > Model.TormevoDate.Today.Date Then
                AddValidationError("UpdatedDate", String.Format(ClassStatus.NotgreaterUpdateDate, NutritionEducationStatus.Name), MessageType.Erratum)
            ElseIf Individual.Application IsNot Nothing Then
                If UpdatedDate IsNot Nothing AndAlso UpdatedDate.Value.Date < Individual.Application.ApplicationDate Then
                    AddValidationError("UpdatedDate", String.Format(ClassStatus.NotgreaterApplicationUpdateDate, Me.NutritionEducationStatus.Name, Me.Individual.Application.ApplicationDate.ToShortDateString), MessageType.Erratum)
                End If
            End If
        ElseIf Individual.Application IsNot Nothing Then
            If UpdatedDate IsNot Nothing AndAlso UpdatedDate.Value.Date < Individual.Application.ApplicationDate Then
                AddValidationError("UpdatedDate", String.Format(ClassStatus.NotgreaterApplicationUpdateDate, Me.NutritionEducationStatus.Name, Me.Individual.Application.ApplicationDate.ToShortDateString), MessageType.Erratum)
            End If
        End If

    End Sub

    Private Sub ValidationSummaryVisibilityCheck()
        ' Counts every recorded error, whichever property it belongs to.
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
    End Sub

#End Region

End Class
