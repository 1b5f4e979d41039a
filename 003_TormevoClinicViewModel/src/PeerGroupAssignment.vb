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
        StartDate = Model.TormevoDate.Today
        If Vendor IsNot Nothing Then
            CurrentAssignment = Model.Vendor.GetCurrentPeerGroupAssignment(Vendor.ID)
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
            RaisePropertyChanged("CurrentPeerGroupName")
        End Set
    End Property

    Public ReadOnly Property CurrentPeerGroupName As String
        Get
            If CurrentAssignment Is Nothing Then Return Nothing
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
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Assigns the vendor to the selected group from the start date on (the assignment in effect
    ''' ends the day before), finishes the authorization step it was opened for and returns to the checklist.
    ''' </summary>
    Private Sub OnSave(ByVal param As Object)
        ClearAllValidationErrors()
        If SelectedPeerGroup Is Nothing Then
            AddValidationError("SelectedPeerGroup", StringTable.Vendor.ValidationErrorMessages.PeerGroupName, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
            Return
        End If
        Dim assignment As Model.PeerGroupAssignment
        If CurrentAssignment IsNot Nothing AndAlso CurrentAssignment.ID <> 0 AndAlso CurrentAssignment.StartDate.Date >= StartDate.Date Then
            assignment = CurrentAssignment
        Else
            If CurrentAssignment IsNot Nothing AndAlso CurrentAssignment.ID <> 0 Then
                CurrentAssignment.EndDate = StartDate.Date.AddDays(-1)
                CurrentAssignment.Save()
            End If
            assignment = New Model.PeerGroupAssignment With {.VendorID = Vendor.ID}
        End If
        assignment.PeerGroupID = SelectedPeerGroup.ID
        assignment.StartDate = StartDate.Date
        assignment.Save()
        CurrentAssignment = Model.Vendor.GetCurrentPeerGroupAssignment(Vendor.ID)
        PageIsDirty = False
        PostStatusMessage(String.Format(StringTable.VendorPeerGroup.PromptMessages.PeerGroupUpdated, SelectedPeerGroup.Name))

        If AuthorizationStep IsNot Nothing AndAlso Not AuthorizationStep.IsFinished Then
            AuthorizationStep.IsFinished = True
            AuthorizationStep.CompletedDatetime = Model.TormevoDateTime.Now
            AuthorizationStep.CompletedByAppUserID = Model.AppUser.LoggedInUserID
            Model.VendorAuthorizationStep.UpdateVendorAuthorizationStep(AuthorizationStep.VendorAuthorizationStepModel)
            VendorNavigationManager.Current.ReloadNavPanel = True
            EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish("VendorAuthorization")
        End If
    End Sub

End Class
