''' <summary>
''' Screen of the "Determine Peer Group" authorization step: assigning the current vendor to a
''' peer group.
''' </summary>
Public Class PeerGroupAssignment
    Inherits ViewModelBase

    ''' <summary>Shows the current vendor's peer group and the groups it can be assigned to.</summary>
    Public Sub New()
        Vendor = VendorShell.CurrentVendor
        PeerGroups = Model.PeerGroup.GetPeerGroupsExcludingMAR()
        ' StartDate goes through its setter, which marks the page dirty, as SelectedPeerGroup does
        ' below; the reset at the end of the constructor undoes this, so a freshly opened screen
        ' has no unsaved changes.
        StartDate = Model.TormevoDate.Today
        If Vendor IsNot Nothing Then
            Dim evaluation = Model.Vendor.GetMassPeerGroupEvalList().FirstOrDefault(Function(e) e.VendorID = Vendor.ID)
            ' A suggested ID of 0 counts as no suggestion, so m_SuggestedPeerGroupID stays Nothing
            ' and IsManualOverride is False whatever group is picked.
            If evaluation IsNot Nothing AndAlso evaluation.SuggestedPeerGroupID <> 0 Then m_SuggestedPeerGroupID = evaluation.SuggestedPeerGroupID
            CurrentAssignment = Model.Vendor.GetCurrentPeerGroupAssignment(Vendor.ID)
            ' A current group missing from PeerGroups leaves the selection Nothing, and the user
            ' must pick one before saving.
            If CurrentAssignment IsNot Nothing Then SelectedPeerGroup = PeerGroups.FirstOrDefault(Function(g) g.ID = CurrentAssignment.PeerGroupID)
        End If
        PageIsDirty = False
    End Sub

    Private m_AuthorizationStep As VendorAuthorizationStep
    ''' <summary>The authorization step the assignment completes.</summary>
    Public Property AuthorizationStep As VendorAuthorizationStep
        Get
            Return m_AuthorizationStep
        End Get
        Set(ByVal value As VendorAuthorizationStep)
            m_AuthorizationStep = value
            RaisePropertyChanged("AuthorizationStep")
        End Set
    End Property

    Public Property Vendor As Model.Vendor

    Public Property PeerGroups As List(Of Model.PeerGroup)

    Private m_CurrentAssignment As Model.PeerGroupAssignment
    ''' <summary>The vendor's assignment in effect today; Nothing when it has none.</summary>
    Public Property CurrentAssignment As Model.PeerGroupAssignment
        Get
            Return m_CurrentAssignment
        End Get
        Set(value As Model.PeerGroupAssignment)
            m_CurrentAssignment = value
            RaisePropertyChanged("CurrentAssignment")
            ' CurrentPeerGroupName is derived from this assignment, so both notifications are
            ' raised together.
            RaisePropertyChanged("CurrentPeerGroupName")
        End Set
    End Property

    Public ReadOnly Property CurrentPeerGroupName As String
        Get
            If CurrentAssignment Is Nothing Then Return Nothing
            ' The lookup falls back to GetPeerGroup for a group left out of PeerGroups; if neither
            ' finds it, ?.Name yields Nothing.
            Return If(PeerGroups.FirstOrDefault(Function(g) g.ID = CurrentAssignment.PeerGroupID), Model.PeerGroup.GetPeerGroup(CurrentAssignment.PeerGroupID))?.Name
        End Get
    End Property

    Private m_SelectedPeerGroup As Model.PeerGroup
    Public Property SelectedPeerGroup As Model.PeerGroup
        Get
            Return m_SelectedPeerGroup
        End Get
        Set(value As Model.PeerGroup)
            m_SelectedPeerGroup = value
            PageIsDirty = True
            ClearValidationErrors("SelectedPeerGroup")
            RaisePropertyChanged("SelectedPeerGroup")
            ' IsManualOverride depends on the selection, so bound controls such as the override
            ' reason fields refresh with it.
            RaisePropertyChanged("IsManualOverride")
        End Set
    End Property

    Private m_SuggestedPeerGroupID As Integer?
    ''' <summary>The peer group whose criteria the vendor meets best; Nothing when none is suggested.</summary>
    Public ReadOnly Property SuggestedPeerGroupName As String
        Get
            If Not m_SuggestedPeerGroupID.HasValue Then Return Nothing
            ' The name is found only among PeerGroups, so a suggested ID outside that list gives
            ' Nothing even though m_SuggestedPeerGroupID has a value.
            Return PeerGroups.FirstOrDefault(Function(g) g.ID = m_SuggestedPeerGroupID.Value)?.Name
        End Get
    End Property

    ''' <summary>True when the selected group is not the suggested one: the assignment then needs an override reason.</summary>
    Public ReadOnly Property IsManualOverride As Boolean
        Get
            ' Example: suggested group 5 and selected group 7 gives True; selected 5, or no
            ' suggestion at all, gives False.
            Return m_SuggestedPeerGroupID.HasValue AndAlso SelectedPeerGroup IsNot Nothing AndAlso SelectedPeerGroup.ID <> m_SuggestedPeerGroupID.Value
        End Get
    End Property

    Public ReadOnly Property OverrideReasons As IList(Of Lookup.PeerGroupAssignmentManualOverrideReason)
        Get
            Return ConfigurationVM.OverrideReasons
        End Get
    End Property

    Private m_SelectedOverrideReason As Lookup.PeerGroupAssignmentManualOverrideReason
    Public Property SelectedOverrideReason As Lookup.PeerGroupAssignmentManualOverrideReason
        Get
            Return m_SelectedOverrideReason
        End Get
        Set(value As Lookup.PeerGroupAssignmentManualOverrideReason)
            m_SelectedOverrideReason = value
            PageIsDirty = True
            ClearValidationErrors("SelectedOverrideReason")
            RaisePropertyChanged("SelectedOverrideReason")
            ' IsOtherOverrideReason depends on the chosen reason, so it is raised here.
            RaisePropertyChanged("IsOtherOverrideReason")
        End Set
    End Property

    ''' <summary>True when the override reason chosen is "Other", which must be written out.</summary>
    Public ReadOnly Property IsOtherOverrideReason As Boolean
        Get
            ' The name is trimmed and compared case-insensitively, so " OTHER " also counts as
            ' Other.
            Return SelectedOverrideReason IsNot Nothing AndAlso String.Equals(If(SelectedOverrideReason.Name, "").Trim(), "Other", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Private m_OtherOverrideReason As String
    Public Property OtherOverrideReason As String
        Get
            Return m_OtherOverrideReason
        End Get
        Set(value As String)
            m_OtherOverrideReason = value
            PageIsDirty = True
            ClearValidationErrors("OtherOverrideReason")
            RaisePropertyChanged("OtherOverrideReason")
        End Set
    End Property

    Private m_StartDate As Date
    ''' <summary>The day the new assignment takes effect.</summary>
    Public Property StartDate As Date
        Get
            Return m_StartDate
        End Get
        Set(value As Date)
            m_StartDate = value
            PageIsDirty = True
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            ' A new command is built on each read; it has no CanExecute delegate, so it is always
            ' enabled.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Assigns the vendor to the selected group from the start date on (the assignment in effect
    ''' ends the day before), finishes the authorization step it was opened for and returns to the checklist.
    ''' </summary>
    Private Sub OnSave(ByVal param As Object)
        ' Errors from the last save are cleared first, so IsValid reflects only this attempt.
        ClearAllValidationErrors()
        If SelectedPeerGroup Is Nothing Then
            AddValidationError("SelectedPeerGroup", StringTable.Vendor.ValidationErrorMessages.SelectPeerGroup, MessageType.Erratum)
        ElseIf IsManualOverride AndAlso (SelectedOverrideReason Is Nothing OrElse (IsOtherOverrideReason AndAlso String.IsNullOrWhiteSpace(OtherOverrideReason))) Then
            AddValidationError("SelectedOverrideReason", StringTable.Vendor.ValidationErrorMessages.OtherOverrideReason, MessageType.Erratum)
        End If
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        Dim assignment As Model.PeerGroupAssignment
        ' A saved current assignment (ID not 0) that starts on or after the new start date is
        ' edited in place instead of being closed. Example: current starts in ten days and
        ' StartDate is today, so that row is reused and moved to today.
        If CurrentAssignment IsNot Nothing AndAlso CurrentAssignment.ID <> 0 AndAlso CurrentAssignment.StartDate.Date >= StartDate.Date Then
            assignment = CurrentAssignment
        Else
            If CurrentAssignment IsNot Nothing AndAlso CurrentAssignment.ID <> 0 Then
                ' Otherwise the saved current assignment is closed the day before the new one
                ' starts. Example: StartDate today sets its EndDate to yesterday, and a new row
                ' for the vendor begins today.
                CurrentAssignment.EndDate = StartDate.Date.AddDays(-1)
                CurrentAssignment.Save()
            End If
            assignment = New Model.PeerGroupAssignment With {.VendorID = Vendor.ID}
        End If
        assignment.PeerGroupID = SelectedPeerGroup.ID
        assignment.StartDate = StartDate.Date
        ' CType(Nothing, Integer?) keeps If typed as a nullable, so a non-override stores Nothing
        ' and not 0.
        assignment.ManualOverrideReasonID = If(IsManualOverride, SelectedOverrideReason.ID, CType(Nothing, Integer?))
        ' The written reason is kept only for an override whose reason is Other; otherwise any
        ' stale text is cleared.
        assignment.OtherOverrideReason = If(IsManualOverride AndAlso IsOtherOverrideReason, OtherOverrideReason, Nothing)
        assignment.Save()
        ' The assignment is reloaded so that CurrentPeerGroupName shows what is in effect today.
        ' With a future StartDate, this can still be the old group.
        CurrentAssignment = Model.Vendor.GetCurrentPeerGroupAssignment(Vendor.ID)
        PageIsDirty = False
        PostStatusMessage(StringTable.VendorAuthorization.InformationalMessages.PeerGroupAssignmentSuccess)

        ' The step is finished only once. A screen opened without a step, or for a finished step,
        ' saves the assignment and stays here.
        If AuthorizationStep IsNot Nothing AndAlso Not AuthorizationStep.IsFinished Then
            AuthorizationStep.IsFinished = True
            AuthorizationStep.CompletedDatetime = Model.TormevoDateTime.Now
            AuthorizationStep.CompletedByAppUserID = Model.AppUser.LoggedInUserID
            Model.VendorAuthorizationStep.UpdateVendorAuthorizationStep(AuthorizationStep.VendorAuthorizationStepModel)
            ' The nav panel is flagged for reload so that the finished step shows, and then the
            ' checklist screen is opened.
            VendorNavigationManager.Current.ReloadNavPanel = True
            EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish("VendorAuthorization")
        End If
    End Sub

End Class
