' View model for a popup that asks for a reason and comment in one of three modes: recording an
' out-of-order pick, removing one pending-list entry, or clearing a whole list. The constructor
' used fixes the mode. Each reason or comment setter marks the page dirty and re-runs the rule
' that a reason or a comment must be given. On save, the chosen reason ID, comment, status, date
' and logged-in user are stamped onto the entry or entries, and an event is published for the
' mode. Cancel asks for confirmation only when something was edited.
Imports Tormevo.Framework.Logging
Imports Tormevo.Framework.ViewModels.Interfaces
Imports Tormevo.Framework.Service
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework.Utility
Imports Tormevo.Framework.Controls
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework.Security

Public Class PendingListOutOfOrderReasonVM

    Inherits ViewModelBase
    ''' <summary>
    ''' The single entry edited in override and remove modes. In remove mode, PendingList holds the
    ''' stamped entry after save.
    ''' </summary>
    Private m_PendingList As Model.PendingList
    ''' <summary>
    ''' Output list for clear mode, rebuilt on each save from _PendingListModel.
    ''' </summary>
    Private m_PendingListModel As List(Of Model.PendingList)
    ''' <summary>
    ''' Drives clear-mode branching in Comments, CheckPreSaveValidation and ContinueSave.
    ''' m_IsClearReason is only exposed through IsClearReason.
    ''' </summary>
    Private m_IsClearList As Boolean = False
    Private m_SelectedOverrideReason As Lookup.PendingListOverrideReason
    Private m_SelectedRemoveReason As Lookup.PendingListRemovedReason
    Private m_SelectedClearReason As Lookup.PendingListClearReason
    Private m_IsOverrideReason As Boolean
    Private m_LabelContent As String
    Private m_ShowPopup As Boolean
    Private m_Comments As String
    Private m_TitleName As String
    ''' <summary>
    ''' Input list for clear mode, set by the list constructor and read by ContinueSave.
    ''' </summary>
    Private _PendingListModel As New List(Of Model.PendingList)
    Private m_GiveFocusToOutofOrderPendingList As Boolean
    Private m_GiveFocusToClearPendingList As Boolean

    Private m_IsClearReason As Boolean
    Private m_IsRemoveReason As Boolean
    ''' <summary>
    ''' The four Is...Empty flags hold the result of the last Validate call for each property.
    ''' ValidateOverrideRemoveReasonAndComment combines them with m_IsCommentEmpty.
    ''' </summary>
    Private m_IsOverrideReasonEmpty As Boolean
    Private m_IsCommentEmpty As Boolean

    Private m_IsRemoveReasonEmpty As Boolean
    Private m_IsClearReasonEmpty As Boolean
    Private m_AppointmentName As String

    Public Property PendingList As Model.PendingList
        Get
            Return m_PendingList
        End Get
        Set(value As Model.PendingList)
            m_PendingList = value
        End Set
    End Property

    Public Property PendingListModel As List(Of Model.PendingList)
        Get
            Return m_PendingListModel
        End Get
        Set(value As List(Of Model.PendingList))
            m_PendingListModel = value
        End Set
    End Property

    Public Property SelectedOverrideReason As Lookup.PendingListOverrideReason
        Get
            Return m_SelectedOverrideReason
        End Get
        Set(value As Lookup.PendingListOverrideReason)
            ' The order matters: the reason and comment flags are refreshed first, so the combined
            ' reason-or-comment rule sees current values.
            m_SelectedOverrideReason = value
            PageIsDirty = True
            Validate("SelectedOverrideReason")
            Validate("Comments")
            ValidateOverrideRemoveReasonAndComment()
            Me.RaisePropertyChanged("SelectedOverrideReason")
        End Set
    End Property

    Public Property SelectedRemoveReason As Lookup.PendingListRemovedReason
        Get
            Return m_SelectedRemoveReason
        End Get
        Set(value As Lookup.PendingListRemovedReason)
            m_SelectedRemoveReason = value
            PageIsDirty = True
            Validate("SelectedRemoveReason")
            Validate("Comments")
            ValidateOverrideRemoveReasonAndComment()
            Me.RaisePropertyChanged("SelectedRemoveReason")
        End Set
    End Property

    Public Property SelectedClearReason As Lookup.PendingListClearReason
        Get
            Return m_SelectedClearReason
        End Get
        Set(value As Lookup.PendingListClearReason)
            m_SelectedClearReason = value
            PageIsDirty = True
            Validate("SelectedClearReason")
            Validate("Comments")
            ValidateOverrideRemoveReasonAndComment()
            Me.RaisePropertyChanged("SelectedClearReason")
        End Set
    End Property


    Public Property IsOverrideReason As Boolean
        Get
            Return m_IsOverrideReason
        End Get
        Set(value As Boolean)
            m_IsOverrideReason = value
            Me.RaisePropertyChanged("IsOverrideReason")
        End Set
    End Property

    Public Property IsClearReason As Boolean
        Get
            Return m_IsClearReason
        End Get
        Set(value As Boolean)
            m_IsClearReason = value
            Me.RaisePropertyChanged("IsClearReason")
        End Set
    End Property

    Public Property IsRemoveReason As Boolean
        Get
            Return m_IsRemoveReason
        End Get
        Set(value As Boolean)
            m_IsRemoveReason = value
            Me.RaisePropertyChanged("IsRemoveReason")
        End Set
    End Property

    Public Property LabelContent As String
        Get
            Return m_LabelContent
        End Get
        Set(value As String)
            m_LabelContent = value
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property Comments As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
            PageIsDirty = True
            ' Only the active mode's reason is revalidated with the comment, checked in the order
            ' remove, clear, override. If no mode flag is set, a comment edit marks the page dirty
            ' but validates nothing.
            If m_IsRemoveReason Then
                Validate("SelectedRemoveReason")
                Validate("Comments")
                ValidateOverrideRemoveReasonAndComment()
            ElseIf m_IsClearList Then
                Validate("SelectedClearReason")
                Validate("Comments")
                ValidateOverrideRemoveReasonAndComment()
            ElseIf m_IsOverrideReason Then
                Validate("SelectedOverrideReason")
                Validate("Comments")
                ValidateOverrideRemoveReasonAndComment()
            End If

            Me.RaisePropertyChanged("Comments")
        End Set
    End Property

    Public Property TitleName As String
        Get
            Return m_TitleName
        End Get
        Set(value As String)
            m_TitleName = value
            Me.RaisePropertyChanged("TitleName")
        End Set
    End Property


    Public Property GiveFocusToOutofOrderPendingList As Boolean
        Get
            Return m_GiveFocusToOutofOrderPendingList

        End Get
        Set(value As Boolean)
            m_GiveFocusToOutofOrderPendingList = value
            Me.RaisePropertyChanged("GiveFocusToOutofOrderPendingList")
        End Set
    End Property

    Public Property GiveFocusToClearPendingList As Boolean
        Get
            Return m_GiveFocusToClearPendingList

        End Get
        Set(value As Boolean)
            m_GiveFocusToClearPendingList = value
            Me.RaisePropertyChanged("GiveFocusToClearPendingList")
        End Set
    End Property

    ''' <summary>
    ''' The three reason lists are passed straight through from ConfigurationVM and are read-only
    ''' here.
    ''' </summary>
    Public ReadOnly Property PendingListOverrideReasons As IList(Of Lookup.PendingListOverrideReason)
        Get
            Return ConfigurationVM.PendingListOverrideReasons
        End Get
    End Property

    Public ReadOnly Property PendingListRemovedReasons As IList(Of Lookup.PendingListRemovedReason)
        Get
            Return ConfigurationVM.PendingListRemovedReasons
        End Get
    End Property

    Public ReadOnly Property PendingListClearReasons As IList(Of Lookup.PendingListClearReason)
        Get
            Return ConfigurationVM.PendingListClearReasons
        End Get
    End Property

    ''' <summary>
    ''' Raises no change notification. In remove mode its value is published with
    ''' OnRemoveFromListEvent.
    ''' </summary>
    Public Property AppointmentName As String
        Get
            Return m_AppointmentName
        End Get
        Set(value As String)
            m_AppointmentName = value
        End Set
    End Property

    ''' <summary>
    ''' True selects override mode and sets the out-of-order focus flag. False selects remove mode.
    ''' The backing fields are set directly, so one RaisePropertyChanged call then announces both
    ''' mode flags.
    ''' </summary>
    Public Sub New(PendingListModel As Model.PendingList, IsSelectedOrderChanged As Boolean)
        m_PendingList = PendingListModel

        If IsSelectedOrderChanged = True Then
            m_LabelContent = "Please select a Reason for out of order selection:"
            GiveFocusToOutofOrderPendingList = True
            m_IsOverrideReason = IsSelectedOrderChanged
        Else
            m_LabelContent = "Please select a Reason for removing from list:"
            m_IsRemoveReason = Not IsSelectedOrderChanged
        End If
        RaisePropertyChanged("IsOverrideReason", "IsRemoveReason")
    End Sub

    ''' <summary>
    ''' Clear mode works on the whole list. Both m_IsClearList and m_IsClearReason are set, and
    ''' focus goes to the clear selector instead of the out-of-order one.
    ''' </summary>
    Public Sub New(PendingLists As List(Of Model.PendingList))
        _PendingListModel = PendingLists
        m_LabelContent = "Please select a Reason for clearing the list:"
        m_IsClearList = True
        m_IsClearReason = True
        GiveFocusToOutofOrderPendingList = False
        GiveFocusToClearPendingList = True
    End Sub


    ''' <summary>
    ''' Each read builds a new RelayCommand bound to OnSave, and OnCancelConfirmation relies on this
    ''' by executing it directly.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnSave(NavigateTo As Object)
        ' Fills in any validation not yet done, so saving before the fields have been touched
        ' still reports an empty reason and comment.
        Me.CheckPreSaveValidation()

        If Me.IsValid Then

            Me.IsValidationErrorSummaryVisible = False
            ' The popup is hidden only after the model changes are written and the mode's event is
            ' published. An invalid form leaves the popup open with the error summary shown.
            ContinueSave()
            ShowPopup = False
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub ContinueSave()
        ' Mode precedence is override, then remove, then clear. If no mode flag is set, nothing is
        ' written and no event is published.
        If m_IsOverrideReason Then
            ' Override stamps status, reason ID or Nothing, comment, today's date and the user ID
            ' onto the entry, then publishes OnOutofOrderSaveEvent with no payload.
            m_PendingList.ctPendingListStatusID = PendingListStatus.Override
            If m_SelectedOverrideReason IsNot Nothing Then
                m_PendingList.lkPendingListOverrideReasonID = m_SelectedOverrideReason.ID
            Else
                m_PendingList.lkPendingListOverrideReasonID = Nothing
            End If
            If m_Comments IsNot Nothing Then
                m_PendingList.Comments = m_Comments
            Else
                m_PendingList.Comments = Nothing
            End If
            m_PendingList.OverrideDate = TormevoDate.Today
            m_PendingList.OverridedByID = Model.AppUser.LoggedInUser.ID
            EventService.GetEvent(Of OnOutofOrderSaveEvent).Publish(Nothing)

        ElseIf m_IsRemoveReason Then
            ' At the end of this branch, m_PendingList refers to the entry that was stamped as
            ' removed with the remove reason ID, comment, date and user.
            Dim NewItem As New Model.PendingList
            NewItem = m_PendingList
            m_PendingList = New Model.PendingList
            NewItem.ctPendingListStatusID = PendingListStatus.Removed
            If m_SelectedRemoveReason IsNot Nothing Then
                NewItem.lkPendingListRemovedReasonID = m_SelectedRemoveReason.ID
            Else
                NewItem.lkPendingListRemovedReasonID = Nothing
            End If
            If m_Comments IsNot Nothing Then
                NewItem.Comments = m_Comments
            Else
                NewItem.Comments = Nothing
            End If
            NewItem.RemovedDate = TormevoDate.Today
            NewItem.RemovedByID = Model.AppUser.LoggedInUser.ID
            m_PendingList = NewItem
            EventService.GetEvent(Of OnRemoveFromListEvent).Publish(AppointmentName)
        Else
            If m_IsClearList Then
                ' A fresh output list is built, so saving twice does not add the entries twice.
                ' Each source entry gets the Removed status, the clear reason ID, the comment,
                ' today's date and the user. An empty input list still publishes OnClearListEvent.
                m_PendingListModel = New List(Of Model.PendingList)
                For Each PendingListMdl As Model.PendingList In _PendingListModel
                    Dim NewItem As New Model.PendingList
                    NewItem = PendingListMdl
                    NewItem.ctPendingListStatusID = PendingListStatus.Removed
                    If m_SelectedClearReason IsNot Nothing Then
                        NewItem.lkPendingListClearReasonID = m_SelectedClearReason.ID
                    Else
                        NewItem.lkPendingListClearReasonID = Nothing
                    End If
                    If m_Comments IsNot Nothing Then
                        NewItem.Comments = m_Comments
                    Else
                        NewItem.Comments = Nothing
                    End If
                    NewItem.RemovedDate = TormevoDate.Today
                    NewItem.RemovedByID = Model.AppUser.LoggedInUser.ID
                    m_PendingListModel.Add(NewItem)
                Next
                EventService.GetEvent(Of OnClearListEvent).Publish(Nothing)
            End If
        End If
    End Sub

    Private Sub OnCancel(NavigateTo As Object)

        ' PageIsDirty is set only by the reason and comment setters. Without edits, the popup
        ' closes with no prompt.
        If PageIsDirty Then
            Me.ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub

    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)

        ' Yes saves: the save command checks validation and hides the popup itself when valid.
        ' Then IsValid is checked again to decide whether to publish CancelYesCommandEvent. No
        ' discards and closes. Cancel keeps the popup open unchanged.
        If Param.Result = MessageBoxResult.Yes Then
            BPSaveCommand.Execute(Nothing)
            If IsValid Then
                IsValidationErrorSummaryVisible = False
                ShowPopup = False
                EventService.GetEvent(Of CancelYesCommandEvent).Publish(Nothing)
            Else
                IsValidationErrorSummaryVisible = True
            End If
        ElseIf Param.Result = MessageBoxResult.No Then
            ShowPopup = False
            EventService.GetEvent(Of CancelYesCommandEvent).Publish(Nothing)
        End If
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' Validates only properties the user has not yet triggered, then always applies the
        ' combined rule. Remove is checked before clear, then override.
        If m_IsRemoveReason Then
            If Not HasBeenValidated("SelectedRemoveReason") Then
                Validate("SelectedRemoveReason")
            End If
            If Not HasBeenValidated("Comments") Then
                Validate("Comments")
            End If
            ValidateOverrideRemoveReasonAndComment()
        ElseIf m_IsClearList Then
            If Not HasBeenValidated("SelectedClearReason") Then
                Validate("SelectedClearReason")
            End If
            If Not HasBeenValidated("Comments") Then
                Validate("Comments")
            End If
            ValidateOverrideRemoveReasonAndComment()
        Else
            If m_IsOverrideReason Then
                If Not HasBeenValidated("SelectedOverrideReason") Then
                    Validate("SelectedOverrideReason")
                End If

                If Not HasBeenValidated("Comments") Then
                    Validate("Comments")
                End If
                ValidateOverrideRemoveReasonAndComment()
            End If
        End If
    End Sub

    Private Sub Validate(PropertyName As String)
        ' Errors for this property are cleared first, so each call recomputes its flag from
        ' scratch. Example: a Nothing reason sets the flag to True, and a non-Nothing reason
        ' resets it to False.
        ClearValidationErrors(PropertyName)

        Select Case (PropertyName)
            Case "SelectedRemoveReason"
                m_IsRemoveReasonEmpty = False
                If m_SelectedRemoveReason Is Nothing Then
                    m_IsRemoveReasonEmpty = True
                End If
            Case "Comments"
                m_IsCommentEmpty = False
                ' Both Nothing and the empty string count as an empty comment, but whitespace-only
                ' text does not.
                If String.IsNullOrEmpty(m_Comments) Then
                    m_IsCommentEmpty = True
                End If
            Case "SelectedOverrideReason"
                m_IsOverrideReasonEmpty = False
                If m_SelectedOverrideReason Is Nothing Then
                    m_IsOverrideReasonEmpty = True
                End If
            Case "SelectedClearReason"
                m_IsClearReasonEmpty = False
                If m_SelectedClearReason Is Nothing Then
                    m_IsClearReasonEmpty = True
                End If
        End Select
        RaisePropertyChanged(PropertyName)
    End Sub

    Private Sub ValidateOverrideRemoveReasonAndComment()
        ' An error is added only when a reason flag and the comment flag are both True. Example in
        ' remove mode: reason Nothing and comment "" give True and True, so the error is attached
        ' to SelectedRemoveReason. Typing "x" makes the comment flag False, so
        ' ClearAllValidationErrors runs. Override is tested first, then remove, then clear.
        If m_IsOverrideReasonEmpty AndAlso m_IsCommentEmpty Then
            AddValidationError("SelectedOverrideReason", StringTable.Appointment.Scheduling.PendingList.ValidationErrorMessages.ReasonorCommentRequired, MessageType.Erratum)
        ElseIf m_IsRemoveReasonEmpty AndAlso m_IsCommentEmpty Then
            AddValidationError("SelectedRemoveReason", StringTable.Appointment.Scheduling.PendingList.ValidationErrorMessages.ReasonorCommentRequired, MessageType.Erratum)
        ElseIf m_IsClearReasonEmpty AndAlso m_IsCommentEmpty Then
            AddValidationError("SelectedClearReason", StringTable.Appointment.Scheduling.PendingList.ValidationErrorMessages.ReasonorCommentRequired, MessageType.Erratum)
        Else
            ClearAllValidationErrors()
        End If
        ' All four properties are announced so the bound controls refresh their error display,
        ' whichever branch ran.
        RaisePropertyChanged("SelectedOverrideReason", "SelectedRemoveReason", "Comments", "SelectedClearReason")
    End Sub

End Class
