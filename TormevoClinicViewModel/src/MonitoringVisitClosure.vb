' Backs a dialog that closes out a monitoring visit for the current vendor by choosing a final
' assessment. The constructor captures the visit model, loads its assessed violations and the
' vendor authorization, then calls Initialize to fill the assessment choices. Picking an
' assessment decides whether the remove-violations button is shown. The close command validates,
' asks for confirmation, then saves the comment thread, the visit fields and the authorization
' changes in one transaction before raising CloseButtonPressed. Cancel either closes at once or
' goes through a save prompt, and raises CancelButtonPressed when the user declines to save.
Imports System
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections
Imports System.Collections.Generic
Imports System.Transactions
Imports System.Windows

Imports Tormevo
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.Utility.SecurityManager
Imports Tormevo.Model

Imports Microsoft.Practices.Composite.Presentation.Commands

Public Class MonitoringVisitClosure
    Inherits ViewModelBase

#Region " Public Events "
    ''' <summary>
    ''' Raised only from OnCancelConfirmation when the result is No, after ShowPopup has been
    ''' cleared.
    ''' </summary>
    Public Delegate Sub CancelButtonPressedEventHandler()
    Public Event CancelButtonPressed As CancelButtonPressedEventHandler
    ''' <summary>
    ''' Raised only after a confirmed close has committed its transaction and posted a status
    ''' message.
    ''' </summary>
    Public Delegate Sub CloseButtonPressedEventHandler()
    Public Event CloseButtonPressed As CloseButtonPressedEventHandler
#End Region

#Region " Private Class Level variables "
    Private m_VendorMonitoringVisitID As Integer

    ''' <summary>
    ''' Keeps the fresh instance created here unless the constructor receives a positive
    ''' vendorAuthorizationID. Closing updates the authorization only when this object's ID is
    ''' positive.
    ''' </summary>
    Private _VendorAuthorization As New Tormevo.Model.VendorAuthorization
    Private _Vendor As Tormevo.Model.Vendor
    Private _VendorInvestigationID As Integer


    Private m_VendorMonitoringVisitVM As VendorMonitoringVisit
    Private _MonitoringVisitClosure As MonitoringVisitClosure

    Private _MonitoringVisitStatuses As IList(Of Lookup.MonitoringVisitStatus)
    Private _MonitoringVisitTypes As IList(Of Lookup.MonitoringVisitType)

    ''' <summary>
    ''' Filled by Initialize with a new collection holding the items of ConfigurationVM's assessment
    ''' list.
    ''' </summary>
    Private _MonitoringVisitAssessments As ObservableCollection(Of Lookup.MonitoringVisitAssessment)

    ''' <summary>
    ''' Initialize sets this field directly for a reopened visit, which bypasses the property
    ''' setter, so loading does not mark the page dirty or run validation.
    ''' </summary>
    Private m_SelectedMonitoringVisitAssessment As Lookup.MonitoringVisitAssessment
    Private m_VendorAuthorizationStep As Tormevo.Model.VendorAuthorizationStep

    Private _ShowPopup As Boolean

    Private m_ShowRemoveViolationsButton As Boolean = False
    Private m_ShowViolationsGrid As Boolean = False
    ''' <summary>
    ''' Rebuilt by BuildVendorViolationList from the visit's assessed violations. OnDeleteViolation
    ''' removes entries from it after deleting them in the model.
    ''' </summary>
    Private m_VendorViolationList As ObservableCollection(Of VendorViolation)
    Private m_SelectedVendorViolation As VendorViolation
    Private m_MonitoringVisit As Tormevo.Model.MonitoringVisit
    ''' <summary>
    ''' Created lazily by the ThreadedCommentsVM getter and stays Nothing until that getter is first
    ''' read.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments
#End Region

#Region " Public Properties "
    Public Property AuthorizationStep() As VendorAuthorizationStep
    Public ReadOnly Property Vendor() As Tormevo.Model.Vendor
        Get
            Return _Vendor
        End Get
    End Property

    Public Property VendorMonitoringVisit() As VendorMonitoringVisit
        Get
            Return m_VendorMonitoringVisitVM
        End Get
        Set(value As VendorMonitoringVisit)
            m_VendorMonitoringVisitVM = value
        End Set
    End Property

    Public Property MonitoringVisitStatuses() As IList(Of Lookup.MonitoringVisitStatus)
        Get
            Return _MonitoringVisitStatuses
        End Get
        Set(ByVal value As IList(Of Lookup.MonitoringVisitStatus))
            _MonitoringVisitStatuses = value
        End Set
    End Property

    Public Property MonitoringVisitTypes() As IList(Of Lookup.MonitoringVisitType)
        Get
            Return _MonitoringVisitTypes
        End Get
        Set(ByVal value As IList(Of Lookup.MonitoringVisitType))
            _MonitoringVisitTypes = value
        End Set
    End Property

    Public Property MonitoringVisitAssessments() As ObservableCollection(Of Lookup.MonitoringVisitAssessment)
        Get
            Return _MonitoringVisitAssessments
        End Get
        Set(value As ObservableCollection(Of Lookup.MonitoringVisitAssessment))
            _MonitoringVisitAssessments = value
        End Set
    End Property

    Public Property SelectedMonitoringVisitAssessment() As Lookup.MonitoringVisitAssessment
        Get
            Return m_SelectedMonitoringVisitAssessment
        End Get
        Set(ByVal value As Lookup.MonitoringVisitAssessment)
            ' Order matters: OnSelectedAssessmentChanged reads the new value to set the button's
            ' visibility before the page is marked dirty and validated. The change notification
            ' comes last, so bound views see the final state.
            m_SelectedMonitoringVisitAssessment = value
            OnSelectedAssessmentChanged()
            PageIsDirty = True
            Validate("SelectedMonitoringVisitAssessment")
            RaisePropertyChanged("SelectedMonitoringVisitAssessment")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return _ShowPopup
        End Get
        Set(ByVal value As Boolean)
            _ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property MonitoringVisit() As Tormevo.Model.MonitoringVisit
        Get
            Return m_MonitoringVisit
        End Get
        Set(ByVal value As Tormevo.Model.MonitoringVisit)
            m_MonitoringVisit = value
        End Set
    End Property

    Public Property ShowRemoveViolationsButton() As Boolean
        Get
            Return m_ShowRemoveViolationsButton
        End Get
        Set(ByVal value As Boolean)
            m_ShowRemoveViolationsButton = value
            RaisePropertyChanged("ShowRemoveViolationsButton")
        End Set
    End Property

    Public Property ShowViolationsGrid() As Boolean
        Get
            Return m_ShowViolationsGrid
        End Get
        Set(ByVal value As Boolean)
            m_ShowViolationsGrid = value
            RaisePropertyChanged("ShowViolationsGrid")
        End Set
    End Property

    Public Property VendorViolationList() As ObservableCollection(Of VendorViolation)
        Get
            Return m_VendorViolationList
        End Get
        Set(value As ObservableCollection(Of VendorViolation))
            m_VendorViolationList = value
            RaisePropertyChanged("VendorViolationList")
        End Set
    End Property

    Public Property SelectedVendorViolation() As VendorViolation
        Get
            Return m_SelectedVendorViolation
        End Get
        Set(ByVal value As VendorViolation)
            ' Raises no change notification. OnDeleteViolation reads this field to know which
            ' violation to delete.
            m_SelectedVendorViolation = value
        End Set
    End Property

    ''' <summary>
    ''' Set once by the constructor. A reopened visit skips the cancel save prompt, records who
    ''' reopened it and the date on close, and is the only case where violation removal applies.
    ''' </summary>
    Public Property IsReopened As Boolean = False

    ''' <summary>
    ''' A plain auto-property with no notification. OnRemoveViolations clears it, which makes the
    ''' CanExecute of RemoveVolationsCommand return False.
    ''' </summary>
    Public Property RemoveViolationsButtonEnabled As Boolean = True

    ReadOnly Property IsChangingFailedAssessment As Boolean
        Get
            ' True only when the visit's stored assessment ID is 2 and the selected one is any
            ' other ID. A missing stored ID becomes 0, which gives False. Example: stored 2 with
            ' selected 3 gives True; stored 2 with selected 2 gives False.
            Dim lookupNdx = m_MonitoringVisit.ctMonitoringVisitAssessmentID.GetValueOrDefault
            Return lookupNdx = 2 AndAlso Not m_SelectedMonitoringVisitAssessment.ID = 2
        End Get
    End Property

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' An existing thread ID reloads that thread. Otherwise a new thread is started,
                ' and the visit gets its ID only if the thread is saved during close.
                If m_MonitoringVisit.CommentThreadID.HasValue Then
                    ' Reload the Comment Thread from the DB
                    m_ThreadedCommentsVM = New ThreadedComments(New Tormevo.Model.CommentThread With {.ID = m_MonitoringVisit.CommentThreadID.Value})
                Else
                    ' Create a new Comment Thread
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                ' Any add, edit or delete in the thread marks this dialog dirty, so Cancel can
                ' prompt to save.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
#End Region

#Region " Constructor(s) "
    ''' <summary>
    ''' The ByRef parameters are only read here. The visit model must be assigned before
    ''' BuildVendorViolationList, which queries by its ID. Initialize runs last because it reads
    ''' IsReopened and the visit's assessment.
    ''' </summary>
    Public Sub New(ByVal VendorID As Integer, ByRef vendorMonitoringVisit As VendorMonitoringVisit, ByRef vendorAuthorizationID As Integer, ByRef vendorInvestigationID As Integer, ByVal reopened As Boolean)
        m_VendorMonitoringVisitVM = vendorMonitoringVisit
        m_VendorMonitoringVisitID = vendorMonitoringVisit.ID
        m_MonitoringVisit = vendorMonitoringVisit.MonitoringVisitModel
        IsReopened = reopened
        _Vendor = VendorShell.CurrentVendor
        BuildVendorViolationList()

        ' Save Current or ReAuth VAS
        If vendorAuthorizationID > 0 Then
            If _Vendor.IsReAuthorizing Then
                _VendorAuthorization = _Vendor.ReauthorizationVendorAuthorization
            Else
                _VendorAuthorization = _Vendor.CurrentVendorAuthorization
            End If
        End If
        _VendorInvestigationID = vendorInvestigationID

        Initialize()
    End Sub

#End Region

#Region " Commands and Command related code "

    Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCloseCommand))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancelCommand))
        End Get
    End Property

    Public ReadOnly Property RemoveVolationsCommand() As System.Windows.Input.ICommand
        Get
            ' Enabled until Remove Violations has been clicked, and only for users with update
            ' access to monitoring visits.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnRemoveViolations), Function(a) RemoveViolationsButtonEnabled AndAlso HasUpdateAccess(SecureResource.MonitoringVisit, True))
        End Get
    End Property

    Public ReadOnly Property DeleteViolationCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnDeleteViolation), Function(a) HasUpdateAccess(SecureResource.MonitoringVisit, True))
        End Get
    End Property

    Private Sub OnCancelCommand(ByVal NavigateTo As Object)
        ' A dirty, editable page that is not reopened asks Yes/No/Cancel. Every other case acts as
        ' if No was chosen and closes without saving.
        If PageIsDirty AndAlso (Not PageIsReadOnly) AndAlso (Not IsReopened) Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", System.Windows.MessageBoxButton.YesNoCancel, System.Windows.MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Cancel at the prompt matches neither branch, so the dialog stays open unchanged.
        If e.Result = MessageBoxResult.No Then
            ShowPopup = False
            RaiseEvent CancelButtonPressed()

        ElseIf e.Result = MessageBoxResult.Yes Then
            'Saves, then closes. 
            Me.OnCloseCommand(Nothing)
        End If

    End Sub

    Private Sub OnCloseCommand(ByVal NavigateTo As Object)
        ' Earlier errors and the summary are cleared so that only this attempt's result is shown.
        ClearAllValidationErrors()
        Me.IsValidationErrorSummaryVisible = False
        ' Validate clears all errors on each call, so each later check runs only when the
        ' earlier checks passed, and at most one message is shown.
        Validate("SelectedMonitoringVisitAssessment")
        If Me.IsValid Then
            Validate("RemoveAllViolations")
        End If
        If Me.IsValid Then
            Validate("ReopeningAndRemoveViolationPermissionMissing")
        End If
        If Me.IsValid Then
            ' Saving starts only after the user confirms, in OnCloseMonitoringVisitConfirmation.
            ShowMessageBox("Saving this Final Status will make the Monitoring Visit a permanent part" & vbCrLf & "of the Vendor Record that cannot be modified. Do you want to continue?", "Warning!", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Exclamation, AddressOf OnCloseMonitoringVisitConfirmation, False)
        Else
            ShowValidationErrorSummaryPopup = True
            RaisePropertyChanged("SelectedMonitoringVisitAssessment")
        End If
    End Sub

    Private Sub OnCloseMonitoringVisitConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Every save below runs inside one TransactionScope. If an exception skips
            ' trans.Complete, disposing the scope rolls back the work enlisted in it.
            Using trans As New TransactionScope()
                Dim isThreadSaved = False
                ' The thread is saved only when it has unsaved changes, and the visit takes the
                ' thread's ID only when that save reports success.
                If m_ThreadedCommentsVM.PageIsDirty Then
                    isThreadSaved = m_ThreadedCommentsVM.SaveCommentThread(False)
                    If isThreadSaved Then
                        m_MonitoringVisit.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    End If
                End If
                ' Closing stamps the completion time, the chosen assessment ID and the closing
                ' user on the visit model.
                m_MonitoringVisit.CompletedDate = TormevoDateTime.Now
                m_MonitoringVisit.ctMonitoringVisitAssessmentID = SelectedMonitoringVisitAssessment.ID
                m_MonitoringVisit.ClosedByAppUserID = AppUser.LoggedInUser.ID
                ' A reopened visit also records who reopened it and today's date.
                If IsReopened Then
                    m_MonitoringVisit.ReopenedByAppUserID = AppUser.LoggedInUser.ID
                    m_MonitoringVisit.ReopenedDate = TormevoDate.Today
                End If

                ' Update Vendor Authorization
                If _VendorAuthorization.ID > 0 Then
                    ' Assessment ID 1 completes the monitoring-visit step of the authorization and
                    ' reloads the vendor. Any other ID clears the visit link on the authorization
                    ' record instead.
                    If SelectedMonitoringVisitAssessment.ID = 1 Then
                        ' Completet Authorization Step
                        Tormevo.Model.VendorAuthorization.UpdateVendorAuthorizationStep(_VendorAuthorization.ID, Tormevo.Model.VendorAuthorization.SystemVendorAuthorizationSteps.MonitoringVisit, Nothing)

                        ' Refresh Vendor to save VMV, Association and Mentors before startind a new ReAuth
                        VendorNavigationManager.Current.ReloadNavPanel = True  ' Reloady the NavPanel to force it to create an new ReAuth NavItem
                        VendorShell.RefreshVendor()   ' Save any changes to Vendor or Summary tab
                    Else
                        ' Unset VMV for permenently disqulified Vendor Auth
                        Dim vendorAuth As New Tormevo.Model.VendorAuthorization
                        ' The authorization is read again by ID, its visit link is set to an empty
                        ' Integer?, and the record is written back. The instance created on the
                        ' line above is replaced.
                        vendorAuth = Tormevo.Model.VendorAuthorization.GetVendorAuthorization(_VendorAuthorization.ID)
                        vendorAuth.VendorMonitoringVisitID = New Integer?
                        Tormevo.Model.VendorAuthorization.UpdateVendorAuthorization(vendorAuth)
                        VendorShell.RefreshVendor()
                    End If
                ElseIf _VendorInvestigationID > 0 Then  ' Update Vendor Investigation 
                    ' the Investigaion Authorization Step is already zero
                End If
                ' Commits the scope. This line is not reached if any call above throws.
                trans.Complete()
            End Using

            ' Reads the assessment object held on the visit, not
            ' SelectedMonitoringVisitAssessment. ID 4 picks the reject message from the string
            ' table; every other ID picks the close-success message.
            If m_MonitoringVisit.MonitoringVisitAssessment.ID = 4 Then
                PostStatusMessage(StringTable.MonitoringVisit.InformationalMessages.AccessmentRejectMessage, StatusMessageTypeEnum.Informational)
            Else
                PostStatusMessage(StringTable.MonitoringVisit.InformationalMessages.CloseSuccess, StatusMessageTypeEnum.Informational)
            End If
            ShowPopup = False

            RaiseEvent CloseButtonPressed()
        Else
            ' Choosing No hides the popup but raises no event and keeps what the user entered.
            ShowPopup = False
        End If

    End Sub
#End Region

#Region " Private Methods "
    Private Sub Initialize()
        _MonitoringVisitAssessments = New ObservableCollection(Of Lookup.MonitoringVisitAssessment)(ConfigurationVM.MonitoringVisitAssessments)
        If IsReopened AndAlso m_MonitoringVisit.MonitoringVisitAssessment IsNot Nothing Then
            ' Preselects the item matching the stored assessment. First throws if the configured
            ' list has no item with that ID.
            m_SelectedMonitoringVisitAssessment = _MonitoringVisitAssessments.Where(Function(x) x.ID = m_MonitoringVisit.MonitoringVisitAssessment.ID).First
        End If
    End Sub

    Private Sub OnSelectedAssessmentChanged()
        ' Clearing the selection leaves the button's visibility as it was.
        If m_SelectedMonitoringVisitAssessment Is Nothing Then Return

        ' Show the Remove Violations button if user has permission and IsChangingFailedAssessment
        Dim userHasUpdateAccess As Boolean = HasUpdateAccess(SecureResource.MonitoringVisit, True)
        Dim hasViolations As Boolean = VendorViolationList.Any
        ' Example: a reopened visit, a user with update access, two violations, stored ID 2 and
        ' new ID 3 gives True. Any single False factor hides the button.
        ShowRemoveViolationsButton = IsReopened AndAlso userHasUpdateAccess AndAlso hasViolations AndAlso IsChangingFailedAssessment
    End Sub

    Private Sub OnRemoveViolations(ByVal value As Object)
        ' Only shows the violations grid and disables the command. Violations are then deleted one
        ' at a time through DeleteViolationCommand.
        ShowViolationsGrid = True
        RemoveViolationsButtonEnabled = False
    End Sub

    Private Sub OnDeleteViolation(ByVal value As Object)
        ' Deletes the violation in the model first, then removes the same object from the bound
        ' list so the grid updates.
        Tormevo.Model.VendorViolation.DeleteVendorViolationForMonitorVisit(m_MonitoringVisit.ID, m_SelectedVendorViolation.ID)
        VendorViolationList.Remove(m_SelectedVendorViolation)
    End Sub

#End Region

#Region "Helper Methods"
    Private Sub BuildVendorViolationList()
        ' The field is set to an empty list first so that it is never Nothing while the records
        ' load. Each assessed record is wrapped with its Violation fetched by ID, one lookup per
        ' violation. The filled list is assigned through the property, which raises one change
        ' notification.
        m_VendorViolationList = New ObservableCollection(Of VendorViolation)
        Dim tmpvendorViolationList As New ObservableCollection(Of VendorViolation)
        Dim result = Tormevo.Model.VendorViolation.GetAssessedVendorViolationsForMonitorVisit(m_MonitoringVisit.ID)
        For Each assessedViolation In result
            Dim vv As VendorViolation = New VendorViolation(assessedViolation)
            vv.Violation = New Violation(Tormevo.Model.Violation.GetViolation(assessedViolation.ViolationID))
            tmpvendorViolationList.Add(vv)
        Next

        VendorViolationList = tmpvendorViolationList
    End Sub

    Private Sub Validate(ByVal PropertyName As String)
        ' The SelectedMonitoringVisitAssessment setter also calls this method, so changing the
        ' selection clears any error summary left by an earlier close attempt.
        ClearAllValidationErrors()
        ShowValidationErrorSummaryPopup = False

        Select Case PropertyName
            Case "SelectedMonitoringVisitAssessment"
                If IsNothing(SelectedMonitoringVisitAssessment) Then
                    AddValidationError("SelectedMonitoringVisitAssessment", StringTable.MonitoringVisit.ValidationErrorMessages.Status, MessageType.Erratum)
                End If

            Case "RemoveAllViolations", "ReopeningAndRemoveViolationPermissionMissing"
                ' Both keys share one condition and split on access. With update access, only the
                ' RemoveAllViolations key adds an error; without it, only the permission key does.
                ' The new status name fills in the message format.
                If IsReopened AndAlso IsChangingFailedAssessment AndAlso VendorViolationList.Any Then
                    Dim newStatus = m_SelectedMonitoringVisitAssessment.Name
                    If HasUpdateAccess(SecureResource.MonitoringVisit, True) Then
                        If PropertyName = "RemoveAllViolations" Then
                            AddValidationError("RemoveAllViolations", String.Format(StringTable.MonitoringVisit.ValidationErrorMessages.RemoveAllViolations, newStatus), MessageType.Erratum)
                        End If
                    Else
                        If PropertyName = "ReopeningAndRemoveViolationPermissionMissing" Then
                            AddValidationError("ReopeningAndRemoveViolationPermissionMissing", String.Format(StringTable.MonitoringVisit.ValidationErrorMessages.RemovePermissionMissing, newStatus), MessageType.Erratum)
                        End If
                    End If
                End If

        End Select
    End Sub

    Private Sub NotifyThreadedCommentsUpdated(CommentItem As CommentItem)
        ' Passes the thread's dirty state in one direction only: a clean thread never clears this
        ' page's flag.
        If m_ThreadedCommentsVM Is Nothing = False Then
            If m_ThreadedCommentsVM.PageIsDirty = True Then
                Me.PageIsDirty = True
            End If
        End If
    End Sub
#End Region

End Class
