''' <summary>
''' Popup (or page) that defines a vendor peer group: its name, whether it is inactive and the
''' criteria a vendor of the group meets (those the active criteria settings use).
''' </summary>
Public Class DefinePeerGroup
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>Defines a new peer group of the name typed on the peer groups screen.</summary>
    Public Sub New(ByVal Name As String)
        Me.New(New Model.PeerGroup With {.Name = Name})
    End Sub

    ''' <summary>Edits that peer group.</summary>
    Public Sub New(ByVal PeerGroup As Model.PeerGroup)
        Me.PeerGroup = PeerGroup
        HelpLink = Help.Define_Peer_Groups
        Settings = Model.PeerGroup.GetActiveSettings()
        If PeerGroup.ID <> 0 Then
            Criteria = Model.PeerGroup.GetCriteriaForAllPeerGroups().FirstOrDefault(Function(c) c.PeerGroupID = PeerGroup.ID)
        End If
        If Criteria Is Nothing Then Criteria = New Model.PeerGroupCriteria With {.PeerGroupID = PeerGroup.ID}
        GeographicAreas = Model.GeographicArea.GetAllGeographicArea()
    End Sub

    ''' <summary>The peer group defined or edited here.</summary>
    Public Property PeerGroup As Model.PeerGroup

    ''' <summary>The criteria of the group (new ones for a group that has none).</summary>
    Public Property Criteria As Model.PeerGroupCriteria

    ''' <summary>The active criteria settings: which criteria the groups are defined by. Nothing when none are set.</summary>
    Public Property Settings As Model.PeerGroupCriteriaSetting

    Public Property GeographicAreas As List(Of Model.GeographicArea)

    Public Property Name As String
        Get
            Return PeerGroup.Name
        End Get
        Set(value As String)
            PeerGroup.Name = value
            PageIsDirty = True
            ClearValidationErrors("Name")
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Inactive As Boolean
        Get
            Return PeerGroup.Inactive
        End Get
        Set(value As Boolean)
            PeerGroup.Inactive = value
            PageIsDirty = True
            RaisePropertyChanged("Inactive")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() Not SecurityManager.IsReadOnly(20079, False))
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>Stores the group with its criteria, then closes the popup (or goes back to the peer groups).</summary>
    Private Sub OnSave(ByVal param As Object)
        Dim isNew = PeerGroup.ID = 0
        ClearAllValidationErrors()
        Validate("Name")
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        Model.PeerGroup.SavePeerGroup(PeerGroup, Criteria)
        PageIsDirty = False
        PostStatusMessage(String.Format(If(isNew, StringTable.VendorPeerGroup.PromptMessages.PeerGroupCreated, StringTable.VendorPeerGroup.PromptMessages.PeerGroupUpdated), PeerGroup.Name))
        Close()
    End Sub

    Private Sub OnCancel(ByVal param As Object)
        PageIsDirty = False
        Close()
    End Sub

    Private Sub Close()
        If ShowPopup Then
            ShowPopup = False
        Else
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub

    Private Sub Validate(ByVal PropertyName As String)
        ClearValidationErrors(PropertyName)
        Select Case PropertyName
            Case "Name"
                If String.IsNullOrWhiteSpace(Name) Then
                    AddValidationError("Name", StringTable.Vendor.ValidationErrorMessages.PeerGroupName, MessageType.Erratum)
                ElseIf Model.PeerGroup.GetAllPeerGroupsIncludingInactive().Any(Function(g) g.ID <> PeerGroup.ID AndAlso String.Equals(If(g.Name, "").Trim(), Name.Trim(), StringComparison.OrdinalIgnoreCase)) Then
                    AddValidationError("Name", String.Format(StringTable.Vendor.ValidationErrorMessages.DuplicatePeerGroupName, Name), MessageType.Erratum)
                End If
        End Select
        RaisePropertyChanged(PropertyName)
    End Sub
End Class
