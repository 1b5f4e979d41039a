' Backs a popup for entering or editing a vendor appeal hearing by wrapping a
' Model.VendorAppealHearing and writing every edit straight through to it. Each editable property
' marks the page dirty, raises a change notice and clears that field's validation error. A lazily
' built ThreadedComments view model carries the hearing's comment thread and passes its dirty
' state up to this page. Save runs validation first, then either hands an unsaved hearing (ID 0)
' back to its owner through UpdatedButtonPressed or persists it with its comment thread and raises
' SaveButtonPressed. Cancel asks before discarding only when there are unsaved, editable changes.
Imports Tormevo.Model

Public Class VendorAppealHearing : Inherits ViewModelBase

    ''' <summary>
    ''' OnSave raises UpdatedButtonPressed for a hearing whose ID is still 0 and SaveButtonPressed
    ''' after Model.VendorAppealHearing.Save has run.
    ''' </summary>
    Public Event UpdatedButtonPressed()
    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()
    ''' <summary>
    ''' Set only by the constructor that takes a model, so a hearing built with the parameterless
    ''' constructor starts with an empty comment thread.
    ''' </summary>
    Private m_CommentThreadID As Integer?
    Private m_ThreadedCommentsVM As ThreadedComments

#Region " Initializations "

    ''' <summary>
    ''' The thread ID is copied once here, so assigning a different model later through
    ''' VendorAppealHearingModel does not change which comment thread ThreadedCommentsVM loads.
    ''' </summary>
    Public Sub New(ModelVendorAppealHearing As Model.VendorAppealHearing)
        VendorAppealHearingModel = ModelVendorAppealHearing
        m_CommentThreadID = VendorAppealHearingModel.CommentThreadID
        ListenforErrorChanges = True
        HelpLink = Help.Vendor_Hearing_Information
    End Sub

    ''' <summary>
    ''' A new hearing starts with both the requested and the scheduled date set to today, so both
    ''' pass the "= Nothing" checks in Validate until a user clears them.
    ''' </summary>
    Public Sub New()
        m_VendorAppealHearing = New Model.VendorAppealHearing
        m_VendorAppealHearing.RequestedDate = TormevoDate.Today
        m_VendorAppealHearing.ScheduledDate = TormevoDate.Today
        ListenforErrorChanges = True
        HelpLink = Help.Vendor_Hearing_Information
    End Sub

#End Region

#Region " Properties "

    Private m_VendorAppealHearing As Model.VendorAppealHearing
    ''' <summary>
    ''' Every wrapper property below reads and writes this object, so assigning a new model changes
    ''' what they all return, although only this property's change notice is raised.
    ''' </summary>
    Public Property VendorAppealHearingModel() As Model.VendorAppealHearing
        Get
            Return m_VendorAppealHearing
        End Get
        Set(ByVal value As Model.VendorAppealHearing)
            m_VendorAppealHearing = value
            RaisePropertyChanged("VendorAppealHearingModel")
        End Set
    End Property

    ''' <summary>
    ''' Each setter writes straight into the model, so the model already holds unsaved edits before
    ''' OnSave runs; clearing the field's error lets the next CheckPreSaveValidation judge it
    ''' afresh.
    ''' </summary>
    Public Property RequestedHearingDate() As Date
        Get
            Return m_VendorAppealHearing.RequestedDate
        End Get
        Set(ByVal value As Date)
            m_VendorAppealHearing.RequestedDate = value
            PageIsDirty = True
            RaisePropertyChanged("RequestedHearingDate")
            ClearValidationErrors("RequestedHearingDate")
        End Set
    End Property

    Public Property ScheduledHearingDate() As Date
        Get
            Return m_VendorAppealHearing.ScheduledDate
        End Get
        Set(ByVal value As Date)
            ClearValidationErrors("ScheduledHearingDate")
            m_VendorAppealHearing.ScheduledDate = value
            PageIsDirty = True
            RaisePropertyChanged("ScheduledHearingDate")
        End Set
    End Property

    Private m_LastName As String
    Public Property LastName() As String
        Get
            Return m_VendorAppealHearing.OfficerLastName
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("LastName")
            m_VendorAppealHearing.OfficerLastName = value
            PageIsDirty = True
            RaisePropertyChanged("LastName")
        End Set
    End Property


    Private m_FirstName As String
    Public Property FirstName() As String
        Get
            Return m_VendorAppealHearing.OfficerFirstName
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("FirstName")
            m_VendorAppealHearing.OfficerFirstName = value
            PageIsDirty = True
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property AdjudicationOfficerID() As String
        Get
            Return m_VendorAppealHearing.OfficerID
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("AdjudicationOfficerID")
            m_VendorAppealHearing.OfficerID = value
            PageIsDirty = True
            RaisePropertyChanged("AdjudicationOfficerID")
        End Set

    End Property
    Public Property HearingReasonID As Integer


    Public Property SelectedHearingReason() As Lookup.HearingReason
        Get
            ' The getter builds a new wrapper on each read, or returns Nothing when the model has
            ' no reason, which Validate reports as a missing reason.
            If (m_VendorAppealHearing.HearingReason IsNot Nothing) Then
                Return New Lookup.HearingReason(m_VendorAppealHearing.HearingReason)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Lookup.HearingReason)
            ClearValidationErrors("SelectedHearingReason")
            ' Clearing the selection also marks the page dirty, so it counts as an edit for the
            ' cancel prompt.
            If (value Is Nothing) Then
                m_VendorAppealHearing.HearingReason = Nothing
                PageIsDirty = True
            Else
                m_VendorAppealHearing.HearingReason = value.HearingReasonModel
                PageIsDirty = True
            End If
            RaisePropertyChanged("SelectedHearingReason")

        End Set
    End Property

    Public Property HearingTypeID As Integer

    Public Property SelectedHearingType() As Lookup.HearingType
        Get
            ' Same pattern as SelectedHearingReason: Nothing when the model has no type, otherwise
            ' a fresh wrapper around the model's type.
            If (m_VendorAppealHearing.HearingType IsNot Nothing) Then
                Return New Lookup.HearingType(m_VendorAppealHearing.HearingType)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Lookup.HearingType)
            ClearValidationErrors("SelectedHearingType")
            If (value Is Nothing) Then
                m_VendorAppealHearing.HearingType = Nothing
                PageIsDirty = True
            Else
                m_VendorAppealHearing.HearingType = value.HearingTypeModel
                PageIsDirty = True
            End If
            RaisePropertyChanged("SelectedHearingType")

        End Set
    End Property
    Public Property HearingoutcomeID As Integer

    Public Property HearingOutcome() As Lookup.HearingOutcome
        Get
            ' Unlike the reason and type getters, this one wraps the model's outcome without a
            ' null check, so it always returns a wrapper object, and OnSave reads
            ' HearingOutcomeModel back from it.
            Return New Lookup.HearingOutcome(m_VendorAppealHearing.HearingOutcome)
        End Get
        Set(ByVal value As Lookup.HearingOutcome)
            ClearValidationErrors("Hearingoutcome")
            m_VendorAppealHearing.HearingOutcome = If(value Is Nothing, Nothing, value.HearingOutcomeModel)
            PageIsDirty = True
            RaisePropertyChanged("HearingOutcome")
        End Set
    End Property
    Private m_HearingLocation As String
    Public Property HearingLocation() As String
        Get
            Return m_VendorAppealHearing.Location
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("HearingLocation")
            m_VendorAppealHearing.Location = value
            PageIsDirty = True
            RaisePropertyChanged("HearingLocation")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' The three lookup lists are taken from the shared ConfigurationVM, so all hearing popups
    ''' offer the same choices.
    ''' </summary>
    Public ReadOnly Property HearingTypes() As IList(Of Lookup.HearingType)
        Get
            Return ConfigurationVM.HearingTypes
        End Get
    End Property

    Public ReadOnly Property HearingReasons() As IList(Of Lookup.HearingReason)
        Get
            Return ConfigurationVM.HearingReasons
        End Get
    End Property

    Public ReadOnly Property HearingOutcomes() As IList(Of Lookup.HearingOutcome)
        Get
            Return ConfigurationVM.HearingOutcomes
        End Get
    End Property

    Public Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Built on first read: with a known thread ID it loads that thread, otherwise it
            ' starts an empty one that OnSave can save later.
            If (m_ThreadedCommentsVM Is Nothing) Then
                If (m_CommentThreadID.HasValue) Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_CommentThreadID.Value})
                    ' Reset so that creating the view model for an existing thread does not count
                    ' as an edit; only later comment changes should dirty this page.
                    m_ThreadedCommentsVM.PageIsDirty = False
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                ' Add, edit and delete all go to the same handler, and this happens only when the
                ' getter creates the instance; one assigned through the setter gets no handlers.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
        Set(ByVal value As ThreadedComments)

            m_ThreadedCommentsVM = value
            RaisePropertyChanged("ThreadedCommentsVM")
        End Set
    End Property
    Private Sub NotifyThreadedCommentsUpdated(CommentItem As CommentItem)
        If (m_ThreadedCommentsVM IsNot Nothing) Then
            ' The flag is only ever raised here, never cleared, so an undone comment edit still
            ' leaves the page dirty.
            If m_ThreadedCommentsVM.PageIsDirty Then PageIsDirty = True
        End If
    End Sub

#End Region

#Region " Commands "

#Region " Back Patch Save Command "

    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new RelayCommand bound to OnSave.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
#End Region
#Region " BPCancelCommand "

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region
#Region " Close "

    Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClose)
        End Get
    End Property
    Private Sub OnCancel(ByVal value As Object)
        ' The prompt appears only when there are unsaved changes and the page can be edited;
        ' otherwise the code takes the discard path at once.
        If PageIsDirty AndAlso Not PageIsReadOnly _
       Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", Windows.MessageBoxButton.YesNoCancel, Windows.MessageBoxImage.Question, AddressOf CancelConfirmation, False)
        Else
            ' Passing a synthetic No result reuses the discard branch of CancelConfirmation
            ' without showing a dialog.
            CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub
    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' No hides the popup and drops errors and the dirty flag, but edits already written into
        ' the model by the setters stay in it.
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            Me.ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False

        ElseIf e.Result = MessageBoxResult.Yes Then
            ' Yes saves through the normal validation path; a Cancel result matches neither
            ' branch, so the popup stays open with its edits.
            OnSave(Nothing)
        End If

    End Sub

    Private Sub OnClose(ByVal param As Object)
        ' Closing skips the confirmation prompt and validation and simply hides the popup and
        ' clears the dirty flag.
        ShowPopup = False
        PageIsDirty = False
    End Sub

#End Region

#Region " Save "

    Private Sub OnSave(ByVal param As Object)
        ' Errors are cleared first so that IsValid reflects only what this call's
        ' CheckPreSaveValidation finds.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If IsValid Then
            ' Copies the outcome back through the wrapper from the HearingOutcome getter.
            VendorAppealHearingModel.HearingOutcome = Me.HearingOutcome.HearingOutcomeModel
            ' An unsaved hearing (ID 0) is not persisted here: PageIsDirty stays True and the
            ' owner, notified by UpdatedButtonPressed, is left to store it.
            If VendorAppealHearingModel.ID = 0 Then
                ShowPopup = False
                PageIsDirty = True
                RaiseEvent UpdatedButtonPressed()
            Else
                ' The comment thread is saved before the hearing so that a newly created thread's
                ' ID can be stored on the model that Save then writes.
                If ThreadedCommentsVM.PageIsDirty Then
                    If ThreadedCommentsVM.SaveCommentThread(False) Then
                        VendorAppealHearingModel.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    End If
                End If
                Model.VendorAppealHearing.Save(VendorAppealHearingModel)
                ' Publishing SavePageUpdateTime and the status message lets other views react to
                ' the save through the event aggregator.
                EventAggregatorservice.EventService.GetEvent(Of Events.SavePageUpdateTime).Publish(Nothing)
                Dim status As New Events.StatusMessageEventArgs(StringTable.VendorAppeal.InformationalMessages.SaveSuccess, Events.StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(status)
                ShowPopup = False
                PageIsDirty = False
                RaiseEvent SaveButtonPressed()
            End If
            ' Posted after both branches, including the ID 0 case where nothing was persisted
            ' here.
            PostStatusMessage(StringTable.VendorAppeal.InformationalMessages.HearingSaveSuccess)
        Else
            ' Keeping the page dirty on failure means a later cancel will still ask for
            ' confirmation.
            PageIsDirty = True
        End If
    End Sub

#End Region

#Region " Validation "
    ''' <summary>
    ''' Clears the field's old error, re-checks it and always raises a change notice for it at the
    ''' end, so the bound control refreshes even when the value now passes.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "LastName"
                If LastName Is Nothing OrElse String.IsNullOrEmpty(LastName) Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.LastName, MessageType.Erratum)
                    RaisePropertyChanged("LastName")
                End If
            Case "FirstName"
                If FirstName Is Nothing OrElse String.IsNullOrEmpty(FirstName) Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.FirstName, MessageType.Erratum)
                    RaisePropertyChanged("FirstName")
                End If
            Case "AdjudicationOfficerID"
                If AdjudicationOfficerID Is Nothing OrElse String.IsNullOrEmpty(AdjudicationOfficerID) Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.AdjudicationOfficerID, MessageType.Erratum)
                    RaisePropertyChanged("AdjudicationOfficerID")
                End If
            Case "HearingLocation"
                If HearingLocation Is Nothing OrElse String.IsNullOrEmpty(HearingLocation) Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.HearingLocation, MessageType.Erratum)
                    RaisePropertyChanged("HearingLocation")
                End If
            Case "RequestedHearingDate"
                ' For a Date, "= Nothing" compares against the default Date value, so only a date
                ' that was never set or was reset to the default fails here.
                If RequestedHearingDate = Nothing Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.RequestedHearingDate, MessageType.Erratum)
                    RaisePropertyChanged("RequestedHearingDate")
                ElseIf RequestedHearingDate > TormevoDate.Today.Date Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.RequestedHearingDateFuture, MessageType.Erratum)
                    RaisePropertyChanged("RequestedHearingDate")
                End If
            Case "ScheduledHearingDate"
                If ScheduledHearingDate = Nothing Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.ScheduledHearingDate, MessageType.Erratum)
                    RaisePropertyChanged("ScheduledHearingDate")
                End If
            Case "SelectedHearingType"
                If SelectedHearingType Is Nothing Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.SelectedHearingType, MessageType.Erratum)
                    RaisePropertyChanged("SelectedHearingType")
                End If
            Case "SelectedHearingReason"
                If SelectedHearingReason Is Nothing Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.SelectedHearingReason, MessageType.Erratum)
                    RaisePropertyChanged("SelectedHearingReason")
                End If
        End Select
        RaisePropertyChanged(propertyName)
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' Fields already validated are skipped, so an error raised while editing is kept rather
        ' than checked twice.
        If Not HasBeenValidated("AdjudicationOfficerID") Then
            Validate("AdjudicationOfficerID")
        End If
        If Not HasBeenValidated("LastName") Then
            Validate("LastName")
        End If
        If Not HasBeenValidated("FirstName") Then
            Validate("FirstName")
        End If
        If Not HasBeenValidated("HearingLocation") Then
            Validate("HearingLocation")
        End If
        ' The requested date is checked every time, without the HasBeenValidated guard, so the
        ' "not in the future" rule is applied again on each save.
        Validate("RequestedHearingDate")
        If Not HasBeenValidated("ScheduledHearingDate") Then
            Validate("ScheduledHearingDate")
        End If
        If Not HasBeenValidated("SelectedHearingType") Then
            Validate("SelectedHearingType")
        End If
        If Not HasBeenValidated("SelectedHearingReason") Then
            Validate("SelectedHearingReason")
        End If
        ' The summary popup is shown only when at least one field failed; CancelConfirmation hides
        ' it again.
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

#End Region

#End Region
End Class
