' Backs an outreach-organization search screen: the user narrows by ID, name, type, a state
' agency, and checked local agencies and clinics. The search runs as a background task, and Add,
' Edit, View and double-click publish a navigation event that opens
' AddEditViewOutreachOrganization. Location choices cascade: setting SelectedStateAgency rebuilds
' the local-agency checkbox list and picks its first entry, whose setter rebuilds the clinic list,
' while checking local-agency boxes rebuilds clinics from all checked agencies. The user's work
' locations and special-access ID lists live in Shared fields filled by
' GetAllWorkLocationsForUser, and they must be loaded before any selection setter runs. A
' default-location context taken from the logged-in user's defaults drives the initial selection
' and the IsDefaultLocationNotSetOrChanged flag, and the three level-selected flags act as one
' exclusive choice.
Imports Tormevo.Model.Lookup
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class CreateAndMaintainOutreachOrganizations
    Inherits ViewModelBase

#Region " [PRIVATE MEMBERS] "

    ''' <summary>
    ''' Set True whenever the chosen location or access level differs from the user's stored
    ''' default, or no default exists; the CheckDefault methods set it back to False only on an
    ''' exact match of both ID and level.
    ''' </summary>
    Private m_IsDefaultLocationNotSetOrChanged As Boolean

    ''' <summary>
    ''' Checkbox entries for the local agencies of the selected state agency; rebuilt by the
    ''' SelectedStateAgency setter, which subscribes each entry's IsCheckedChanged so that checking
    ''' a box rebuilds m_Clinics.
    ''' </summary>
    Private m_LocalAgencies As List(Of LocalAgencyCheckboxList)
    ''' <summary>
    ''' Clinic checkbox entries, built either for the one selected local agency or for all checked
    ''' local agencies, whichever ran last; Nothing when no local agency is selected.
    ''' </summary>
    Private m_Clinics As List(Of ClinicCheckboxList)

    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyLocation
    Private m_SelectedClinic As ClinicLocation
    Private m_UpdateDefaultLocation As Boolean

    Private m_IsOKVisible As Boolean
    Private m_IsCancelVisible As Boolean
    Private m_IsGeneric1Visible As Boolean

    ''' <summary>
    ''' Shared, so all instances see the lists from the most recent GetAllWorkLocationsForUser call;
    ''' the three lists are replaced together, which is why the getters below test only the state
    ''' list before loading.
    ''' </summary>
    Private Shared m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private Shared m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private Shared m_AllClinicsForUser As List(Of ClinicVM)

    ''' <summary>
    ''' IDs of locations where the user has special access at each level; they decide the
    ''' Has...LevelAccess flags, the default context, and whether SetLocationAccessLevel
    ''' auto-selects a level.
    ''' </summary>
    Private Shared m_SpecialAccessStateAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessLocalAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessClinicIDsForUser As List(Of Integer)

    Private m_SelectLocationPromptMessage As String
    Private m_ShowSelectLocationPromptMessage As Boolean
    Private m_IsStateAgencyLevelAccessSelected As Boolean
    Private m_IsLocalAgencyLevelAccessSelected As Boolean
    Private m_IsClinicLevelAccessSelected As Boolean
    Private m_HasClinicLevelAccess As Boolean
    Private m_HasStateAgencyLevelAccess As Boolean
    Private m_HasLocalAgencyLevelAccess As Boolean

    ''' <summary>
    ''' Which level the user's stored default belongs to, set by SetInitialDefaultLocationContext;
    ''' compared against the chosen level to decide IsDefaultLocationNotSetOrChanged.
    ''' </summary>
    Private m_DefaultLocationContext As LocationContext
    ''' <summary>
    ''' Its LocationType name, compared with LocationContext member names, decides whether
    ''' OnLocationUpdated and CheckForSingleLocation require a local agency or a clinic.
    ''' </summary>
    Private m_NavigateToPageOnRequiredLocationUpdate As NavPage

    Dim m_AddEditViewOutreachOrganization As New AddEditViewOutreachOrganization

    Private m_OutreachOrganizationID As Integer?
    Public Property OutreachOrganizationID() As Integer?
        Get
            ' A stored 0 reads back as Nothing, so a search with 0 typed in sends no ID. For 0 the
            ' comparison is True and Nothing is returned; for Nothing the comparison yields
            ' Nothing, which If treats as False, and the stored Nothing is returned.
            If m_OutreachOrganizationID = 0 Then Return Nothing
            Return m_OutreachOrganizationID
        End Get
        Set(ByVal value As Integer?)
            If Not value Is Nothing Then
                m_OutreachOrganizationID = value
            Else
                m_OutreachOrganizationID = Nothing
            End If
            RaisePropertyChanged("OutreachOrganizationID")
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Private m_OutreachOrganizationTypes As IList(Of OutreachOrganizationType)
    Public Property OutreachOrganizationTypes() As IList(Of OutreachOrganizationType)
        Get
            Return m_OutreachOrganizationTypes
        End Get
        Set(ByVal value As IList(Of OutreachOrganizationType))
            m_OutreachOrganizationTypes = value
        End Set
    End Property

    Private m_SelectedOutreachType As OutreachOrganizationType
    Public Property SelectedOutreachType As OutreachOrganizationType
        Get
            Return m_SelectedOutreachType
        End Get
        Set(value As OutreachOrganizationType)
            m_SelectedOutreachType = value
            RaisePropertyChanged("SelectedOutreachType")
        End Set
    End Property

    Private m_OutreachOrganizationSearchResults As New ThreadSafeObservableCollection(Of OutreachOrganizationSearchResults)
    Public Property OutreachOrganizationSearchResults As ThreadSafeObservableCollection(Of OutreachOrganizationSearchResults)
        Get
            Return m_OutreachOrganizationSearchResults
        End Get
        Set(value As ThreadSafeObservableCollection(Of OutreachOrganizationSearchResults))
            m_OutreachOrganizationSearchResults = value
            RaisePropertyChanged("OutreachOrganizationSearchResults")
        End Set
    End Property

    ''' <summary>
    ''' This starts as Nothing, so the null checks in OnEdit and Onview skip until a result is
    ''' selected.
    ''' </summary>
    Private m_SelectedOutreachOrganization As OutreachOrganizationSearchResults
    ''' <summary>
    ''' Shares its backing field with OutreachOrganization; this setter raises no change
    ''' notification, while the OutreachOrganization setter raises one under the name
    ''' SelectedOutreachOrganization.
    ''' </summary>
    Public Property SelectedOutreachOrganization As OutreachOrganizationSearchResults
        Get
            Return m_SelectedOutreachOrganization
        End Get
        Set(ByVal value As OutreachOrganizationSearchResults)
            m_SelectedOutreachOrganization = value
        End Set
    End Property

    ''' <summary>
    ''' Writing here also changes what SelectedOutreachOrganization returns, and bindings are told
    ''' about SelectedOutreachOrganization, not about OutreachOrganization.
    ''' </summary>
    Public Property OutreachOrganization As OutreachOrganizationSearchResults
        Get
            Return m_SelectedOutreachOrganization
        End Get
        Set(ByVal value As OutreachOrganizationSearchResults)
            m_SelectedOutreachOrganization = value
            RaisePropertyChanged("SelectedOutreachOrganization")
        End Set
    End Property

#End Region

#Region " PROPERTIES "

    Public Property IsDefaultLocationNotSetOrChanged As Boolean
        Get
            Return m_IsDefaultLocationNotSetOrChanged
        End Get
        Set(ByVal value As Boolean)
            m_IsDefaultLocationNotSetOrChanged = value
            RaisePropertyChanged("IsDefaultLocationNotSetOrChanged")
        End Set
    End Property

    Public Property DefaultLocationContext As LocationContext
        Get
            Return m_DefaultLocationContext
        End Get
        Set(ByVal value As LocationContext)
            m_DefaultLocationContext = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the user's work locations on the first read while the shared list is still Nothing;
    ''' later reads return the shared list as last loaded.
    ''' </summary>
    Public ReadOnly Property StateAgencies As List(Of StateAgencyVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllStateAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property LocalAgencies As List(Of LocalAgencyCheckboxList)
        Get
            Return m_LocalAgencies
        End Get
    End Property

    Public ReadOnly Property Clinics As List(Of ClinicCheckboxList)
        Get
            Return m_Clinics
        End Get
    End Property

    Public Property UpdateDefaultLocation As Boolean
        Get
            Return m_UpdateDefaultLocation
        End Get
        Set(ByVal value As Boolean)
            m_UpdateDefaultLocation = value
        End Set
    End Property

    Public ReadOnly Property AllLocalAgenciesForUser As List(Of LocalAgencyVM)
        Get
            ' Tests the state list rather than the local list because GetAllWorkLocationsForUser
            ' fills all three shared lists in one call.
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllLocalAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property AllClinicsForUser As List(Of ClinicVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllClinicsForUser
        End Get
    End Property

    Public Property SelectedStateAgency As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(ByVal value As StateAgencyVM)
            m_SelectedStateAgency = value
            ' Assigning Nothing clears the whole cascade below it and withdraws state-level
            ' access, which also deselects the state level through the HasStateAgencyLevelAccess
            ' setter.
            If m_SelectedStateAgency Is Nothing Then
                m_LocalAgencies = Nothing
                m_SelectedLocalAgency = Nothing
                m_Clinics = Nothing
                m_SelectedClinic = Nothing
                HasStateAgencyLevelAccess = False
                RaisePropertyChanged("Clinics")
                RaisePropertyChanged("SelectedClinic")
            Else
                ClearValidationErrors("SelectedStateAgency")
                CheckValidationSummaryVisibility()

                ' Keeps only the user's local agencies whose StateAgencyID matches the chosen
                ' state agency and wraps each in an unchecked checkbox entry; subscribing each
                ' entry here is what makes a checkbox change rebuild the clinic list.
                m_LocalAgencies = ConvertToLocalAgencyLocation((From _LocalAgency As LocalAgencyVM In m_AllLocalAgenciesForUser Where _LocalAgency.LocalAgency.StateAgencyID = m_SelectedStateAgency.StateAgency.ID).Distinct.ToList)
                For i As Int32 = 0 To m_LocalAgencies.Count - 1
                    AddHandler m_LocalAgencies(i).IsCheckedChanged, AddressOf ListBox_SelectionChanged
                Next
                ' The access flag must be set before SetLocationAccessLevel, which reads the Has
                ' flags to pick a level; a state agency absent from the special-access list sets
                ' False and so deselects the state level.
                HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(m_SelectedStateAgency.StateAgency.ID)
                SetLocationAccessLevel()

                ' CheckDefaultState reads SelectedStateAgency, which already returns the new value
                ' because the backing field was written first.
                CheckDefaultState()

                ' Goes through the property setter so the clinic list and clinic selection cascade
                ' from the first local agency; an empty list yields Nothing, which clears the
                ' clinics.
                SelectedLocalAgency = m_LocalAgencies.FirstOrDefault
            End If
            RaisePropertyChanged("SelectedStateAgency", "SelectedLocalAgency", "LocalAgencies")
        End Set
    End Property

    Public Property SelectedLocalAgency As LocalAgencyLocation
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal value As LocalAgencyLocation)
            m_SelectedLocalAgency = value
            ' With no local agency the clinic list and clinic are cleared directly, without
            ' running the SelectedClinic setter, and local-level access is withdrawn.
            If m_SelectedLocalAgency Is Nothing Then
                m_Clinics = Nothing
                m_SelectedClinic = Nothing
                HasLocalAgencyLevelAccess = False
            Else
                ClearValidationErrors("SelectedLocalAgency")
                CheckValidationSummaryVisibility()

                ' Rebuilds clinics for this one local agency only, replacing any list built from
                ' checked boxes; every entry starts unchecked.
                m_Clinics = ConvertToClinicLocation((From _Clinic In m_AllClinicsForUser Where _Clinic.Clinic.LocalAgencyID = m_SelectedLocalAgency.LocalAgency.ID).Distinct.ToList)
                HasLocalAgencyLevelAccess = m_SpecialAccessLocalAgencyIDsForUser.Contains(m_SelectedLocalAgency.LocalAgency.ID)
                SetLocationAccessLevel()
                CheckDefaultAgency()
                ' Selecting the first clinic runs its setter, which sets clinic access and checks
                ' the default clinic; an empty list selects Nothing and clears clinic access.
                SelectedClinic = m_Clinics.FirstOrDefault

            End If
            RaisePropertyChanged("SelectedLocalAgency", "SelectedClinic", "Clinics")
        End Set
    End Property

    Public Property SelectedClinic As ClinicLocation
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal value As ClinicLocation)
            m_SelectedClinic = value
            If m_SelectedClinic Is Nothing Then
                HasClinicLevelAccess = False
            Else
                ClearValidationErrors("SelectedClinic")
                CheckValidationSummaryVisibility()

                ' Clinic-level access depends only on whether this clinic's ID is among the user's
                ' special-access clinic IDs.
                HasClinicLevelAccess = m_SpecialAccessClinicIDsForUser.Contains(m_SelectedClinic.Clinic.ID)
                SetLocationAccessLevel()
                CheckDefaultClinic()

            End If
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property

    Public ReadOnly Property IsOKVisible As Boolean
        Get
            Return m_IsOKVisible
        End Get
    End Property

    Public ReadOnly Property IsCancelVisible As Boolean
        Get
            Return m_IsCancelVisible
        End Get
    End Property

    Public ReadOnly Property IsGeneric1Visible As Boolean
        Get
            Return m_IsGeneric1Visible
        End Get
    End Property

    Public ReadOnly Property SelectLocationPromptMessage As String
        Get
            Return m_SelectLocationPromptMessage
        End Get
    End Property

    Public ReadOnly Property ShowSelectLocationPromptMessage As Boolean
        Get
            Return m_ShowSelectLocationPromptMessage
        End Get
    End Property

    Public Property IsStateAgencyLevelAccessSelected() As Boolean
        Get
            Return m_IsStateAgencyLevelAccessSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsStateAgencyLevelAccessSelected = value
            ' Works like a radio button: setting True clears the other two levels, whose setters
            ' then skip their own block because the value is False; setting False only stores and
            ' notifies.
            If value Then
                ClearValidationErrors("LocationType")
                IsLocalAgencyLevelAccessSelected = False
                IsClinicLevelAccessSelected = False

                ' Choosing a level other than the default's level marks the default as changed.
                ' Example: default context Local, user picks the state level; the flag becomes
                ' True and CheckDefaultState does nothing because the context is not State.
                If m_DefaultLocationContext <> LocationContext.State Then
                    IsDefaultLocationNotSetOrChanged = True
                End If

                CheckDefaultState()
            End If
            RaisePropertyChanged("IsStateAgencyLevelAccessSelected")
        End Set

    End Property

    Public Property IsLocalAgencyLevelAccessSelected() As Boolean
        Get
            Return m_IsLocalAgencyLevelAccessSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsLocalAgencyLevelAccessSelected = value
            If value Then
                ClearValidationErrors("LocationType")
                IsStateAgencyLevelAccessSelected = False
                IsClinicLevelAccessSelected = False

                ' Same pattern as the state level: a mismatch with the default context flags a
                ' change, and CheckDefaultAgency can clear the flag only if the selected local
                ' agency is the default one.
                If m_DefaultLocationContext <> LocationContext.Local Then
                    IsDefaultLocationNotSetOrChanged = True
                End If

                CheckDefaultAgency()
            End If
            RaisePropertyChanged("IsLocalAgencyLevelAccessSelected")

        End Set

    End Property

    Public Property IsClinicLevelAccessSelected() As Boolean
        Get
            Return m_IsClinicLevelAccessSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsClinicLevelAccessSelected = value
            If value Then
                ClearValidationErrors("LocationType")
                IsLocalAgencyLevelAccessSelected = False
                IsStateAgencyLevelAccessSelected = False

                ' When the clinic level is the default's level, CheckDefaultClinic decides the
                ' flag from the selected clinic's ID.
                If m_DefaultLocationContext <> LocationContext.Clinic Then
                    IsDefaultLocationNotSetOrChanged = True
                End If

                CheckDefaultClinic()
            End If
            RaisePropertyChanged("IsClinicLevelAccessSelected")

        End Set

    End Property

    Public Property HasStateAgencyLevelAccess As Boolean
        Get
            Return m_HasStateAgencyLevelAccess
        End Get
        Set(ByVal value As Boolean)
            m_HasStateAgencyLevelAccess = value
            ' Losing access at a level also clears that level's selection, so a level the user
            ' cannot use never stays chosen; gaining access does not select the level.
            If Not value Then IsStateAgencyLevelAccessSelected = value
            RaisePropertyChanged("HasStateAgencyLevelAccess")

        End Set
    End Property

    Public Property HasLocalAgencyLevelAccess As Boolean
        Get
            Return m_HasLocalAgencyLevelAccess
        End Get
        Set(ByVal value As Boolean)
            m_HasLocalAgencyLevelAccess = value
            If Not value Then IsLocalAgencyLevelAccessSelected = value
            RaisePropertyChanged("HasLocalAgencyLevelAccess")

        End Set
    End Property

    Public Property HasClinicLevelAccess As Boolean
        Get
            Return m_HasClinicLevelAccess
        End Get
        Set(ByVal value As Boolean)
            m_HasClinicLevelAccess = value
            If Not value Then IsClinicLevelAccessSelected = value
            RaisePropertyChanged("HasClinicLevelAccess")

        End Set
    End Property

    Public ReadOnly Property IsStateAgencySelected As Boolean
        Get
            ' Derived from the backing field on each read.
            Return m_SelectedStateAgency IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsLocalAgencySelected As Boolean
        Get
            Return m_SelectedLocalAgency IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsClinicSelected As Boolean
        Get
            Return m_SelectedClinic IsNot Nothing
        End Get
    End Property

#End Region

#Region " CONSTRUCTOR "

    Sub New()

        ' Construction runs the full Initialize sequence, so work locations are loaded and the
        ' default location is selected before the view binds.
        Initialize()

    End Sub

#End Region

#Region " PUBLIC COMMANDS "

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            ' Each read of a command property builds a new RelayCommand around its handler.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property SearchResultsDoubleClickCommand As System.Windows.Input.ICommand
        Get
            ' Double-click opens the edit screen through OnEdit, yet it is enabled by HasAccess
            ' like View, not by HasUpdateAccess like Add.
            Return New RelayCommand(AddressOf OnSearchResultsDoubleClick, Function(x) SecurityManager.HasAccess(SecurityRights.DSCLOutreachOrganization))
        End Get
    End Property

    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClearCriteria)
        End Get
    End Property

#End Region

#Region " AddNewOutreaachOrganizationCommand "

    Public ReadOnly Property AddNewOutreaachOrganizationCommand As System.Windows.Input.ICommand
        Get
            ' Add is the only command here gated by HasUpdateAccess; the other guarded commands
            ' need only HasAccess.
            Return New RelayCommand(AddressOf OnAddNewOutreaachOrganization, Function(x) SecurityManager.HasUpdateAccess(SecurityRights.DSCLOutreachOrganization))
        End Get
    End Property

    Private Sub OnAddNewOutreaachOrganization(NavigateTo As Object)
        ' True with no ID asks AddEditViewOutreachOrganization for a new, editable record;
        ' navigation happens by publishing the view name and this view model on the navigation
        ' event, not by a direct call.
        Dim addEditView As New AddEditViewOutreachOrganization(True)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "AddEditViewOutreachOrganization", .ViewModel = addEditView})
    End Sub

#End Region

#Region " EditCommand"
    Public ReadOnly Property EditCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit, Function(x) SecurityManager.HasAccess(SecurityRights.DSCLOutreachOrganization))
        End Get
    End Property

    Private Sub OnEdit(ByVal Paramater As Object)
        If SelectedOutreachOrganization IsNot Nothing Then
            ' True marks the target as editable, in contrast to Onview, which passes False with
            ' the same ID; with nothing selected the command does nothing.
            Dim addEditView As New AddEditViewOutreachOrganization(True, SelectedOutreachOrganization.OutreachOrganizationID)
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "AddEditViewOutreachOrganization", .ViewModel = addEditView})
        End If
    End Sub

#End Region

#Region "ViewCommand"

    Public ReadOnly Property ViewCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Onview, Function(x) SecurityManager.HasAccess(SecurityRights.DSCLOutreachOrganization))
        End Get
    End Property

    Private Sub Onview(ByVal Paramater As Object)
        If SelectedOutreachOrganization IsNot Nothing Then
            ' Same navigation as OnEdit, with False as the first argument so the target opens for
            ' viewing.
            Dim addEditView As New AddEditViewOutreachOrganization(False, SelectedOutreachOrganization.OutreachOrganizationID)
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "AddEditViewOutreachOrganization", .ViewModel = addEditView})
        End If
    End Sub

#End Region

#Region " MISC COMMANDS "

    Public ReadOnly Property LocalAgencyChanged As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnLocalAgencyChanged)
        End Get
    End Property

    Private Sub OnLocalAgencyChanged(NavigateTo As Object)
        ' Reruns the clinic rebuild for the current m_SelectedLocalAgency without reassigning it;
        ' only Clinics is announced to bindings.
        If m_SelectedLocalAgency IsNot Nothing Then
            ClearValidationErrors("SelectedLocalAgency")
            CheckValidationSummaryVisibility()

            ' This mirrors the SelectedLocalAgency setter for the current value.
            m_Clinics = ConvertToClinicLocation((From _Clinic In m_AllClinicsForUser Where _Clinic.Clinic.LocalAgencyID = m_SelectedLocalAgency.LocalAgency.ID).Distinct.ToList)
            HasLocalAgencyLevelAccess = m_SpecialAccessLocalAgencyIDsForUser.Contains(m_SelectedLocalAgency.LocalAgency.ID)
            SetLocationAccessLevel()
            CheckDefaultAgency()
            SelectedClinic = m_Clinics.FirstOrDefault

        Else
            m_Clinics = Nothing
            m_SelectedClinic = Nothing
            HasLocalAgencyLevelAccess = False
        End If
        RaisePropertyChanged("Clinics")
    End Sub

    Private Sub OnLocationUpdated(NavigateTo As Object)
        ' Starts from a clean error list; each check below returns right after adding its error,
        ' so at most one error is shown.
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False

        ' True when none of the three levels is selected.
        Dim InputError = Not ((IsStateAgencyLevelAccessSelected OrElse IsLocalAgencyLevelAccessSelected) OrElse IsClinicLevelAccessSelected)

        ' A state agency is required whatever the location type, so this check comes before the
        ' type-specific ones.
        If m_SelectedStateAgency Is Nothing Then
            AddValidationError("SelectedStateAgency", StringTable.Clinic.ValidationErrorMessages.StateAgencyRequired, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
            Return
        End If

        ' Matches enum member names as strings: a LocationType named Local requires a local agency
        ' and one named Clinic requires a clinic, while any other name requires neither. Example:
        ' state chosen, name Clinic, no clinic chosen; only ClinicRequired is added.
        Select Case m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name
            Case LocationContext.Local.ToString
                If m_SelectedLocalAgency Is Nothing Then
                    AddValidationError("SelectedLocalAgency", StringTable.Clinic.ValidationErrorMessages.LocalAgencyRequired, MessageType.Erratum)
                    IsValidationErrorSummaryVisible = True
                    Return
                End If

            Case LocationContext.Clinic.ToString
                If m_SelectedClinic Is Nothing Then
                    AddValidationError("SelectedClinic", StringTable.Clinic.ValidationErrorMessages.ClinicRequired, MessageType.Erratum)
                    IsValidationErrorSummaryVisible = True
                    Return
                End If

        End Select

        ' A missing level choice is an error only when the user has access at some level for the
        ' current selection; with no access anywhere there is nothing to choose, so no error is
        ' added.
        If InputError AndAlso ((HasStateAgencyLevelAccess OrElse HasLocalAgencyLevelAccess) OrElse HasClinicLevelAccess) Then
            AddValidationError("LocationType", StringTable.Clinic.ValidationErrorMessages.LocationTypeRequired, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
            Return
        End If

    End Sub

    Private Sub OnSearchResultsDoubleClick(ByVal e As Object)
        OnEdit(Nothing)
    End Sub

#End Region

#Region " PRIVATE METHODS "

    ''' <summary>
    ''' Order matters: work locations must be loaded before the default context is computed from the
    ''' special-access lists, and the context must be known before SelectDefaultLocation applies it.
    ''' </summary>
    Private Sub Initialize()
        OutreachOrganizationTypes = Tormevo.Model.OutreachOrganization.GetOutreachOrganizationTypes

        HelpLink = Help.Maintain_Outreach_Organizations
        GetAllWorkLocationsForUser()
        SetInitialDefaultLocationContext()
        SelectDefaultLocation()
        SetLocationAccessLevel()
        ' Forces the state level whatever the default context or HasStateAgencyLevelAccess,
        ' clearing any level chosen from the default; when the default context is not State this
        ' also sets IsDefaultLocationNotSetOrChanged to True.
        IsStateAgencyLevelAccessSelected = True

        ' The SelectedStateAgency setter already subscribed each entry; removing before adding
        ' leaves a single subscription per entry, so ListBox_SelectionChanged runs once per
        ' checkbox change.
        For i As Int32 = 0 To LocalAgencies.Count - 1
            RemoveHandler LocalAgencies(i).IsCheckedChanged, AddressOf ListBox_SelectionChanged
            AddHandler LocalAgencies(i).IsCheckedChanged, AddressOf ListBox_SelectionChanged
        Next

    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing) 'Nothing because sender type not needed
    End Sub

    Private Sub OnSearch(NavigateTo As Object)
        ' IsPageLoading is turned off at the end of OnThreadedSearch, not here, because
        ' StartAsynchronousTasks runs the search as a separate task with the command parameter as
        ' its argument.
        IsPageLoading = True
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, NavigateTo)})
    End Sub

    Private Sub OnThreadedSearch(Obj As Object)

        ' Results from an earlier search are removed first, so the list shows only the latest
        ' search.
        OutreachOrganizationSearchResults.Clear()

        Dim LocalAgency = New List(Of Integer)
        ' Only checked items are sent, and with none checked the lists are empty. The clinic
        ' list stays empty when no clinic list has been built.
        LocalAgency = (From _LocalAgency In LocalAgencies Where _LocalAgency.Checked Select _LocalAgency.ID).ToList
        Dim Clinic As New List(Of Integer)
        If Clinics IsNot Nothing Then Clinic = (From _Clinic In Clinics Where _Clinic.Checked Select _Clinic.ID).ToList

        ' An unselected type leaves the Nullable without a value, so the search gets no type
        ' filter.
        Dim nullableOutreachOrganizationTypeID As New Nullable(Of Integer)
        If SelectedOutreachType IsNot Nothing Then
            nullableOutreachOrganizationTypeID = SelectedOutreachType.ID
        End If

        ' OutreachOrganizationID goes through its getter, so a typed 0 is sent as Nothing; the
        ' state agency ID is passed on every search, while the local agency and clinic filters are
        ' the lists of checked IDs.
        Dim SearchResultObject = Tormevo.Model.OutreachOrganization.SearchOutreachOrganization(OutreachOrganizationID, nullableOutreachOrganizationTypeID, Name, SelectedStateAgency.ID, LocalAgency, Clinic)
        ' An empty result leaves the list empty and posts an informational status message instead.
        If SearchResultObject.Count = 0 Then
            PostStatusMessage(StringTable.Operations.CreateAndMaintaintOutreachOrganizations.InformationalMessages.NoResult)
        Else
            For Index = 0 To SearchResultObject.Count - 1
                OutreachOrganizationSearchResults.Add(SearchResultObject(Index))
            Next
        End If

        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Resets the text and type criteria, then reruns Initialize, which reloads work locations and
    ''' rebuilds the location lists with every checkbox unchecked; the result list is left as it is.
    ''' </summary>
    Private Sub OnClearCriteria(ByVal Paramater As Object)
        OutreachOrganizationID = Nothing
        SelectedOutreachType = Nothing
        Name = String.Empty
        Initialize()
    End Sub

    ''' <summary>
    ''' Handler for every local-agency checkbox: replaces the clinic list with the clinics of all
    ''' checked agencies, so clinic check states are reset on each change.
    ''' </summary>
    Private Sub ListBox_SelectionChanged()
        m_Clinics = LoadClinicsForSelectedLocalAgencies()
        RaisePropertyChanged("Clinics")
    End Sub

    Private Function LoadClinicsForSelectedLocalAgencies() As List(Of ClinicCheckboxList)
        ' Example: with agencies 4 and 9 checked, the IDs are {4, 9} and the result is every user
        ' clinic whose LocalAgencyID is 4 or 9; with none checked it is an empty list, not
        ' Nothing.
        Dim selectedLocalAgencyIDs As New List(Of Integer)
        For i As Int32 = 0 To LocalAgencies.Count - 1
            If LocalAgencies.Item(i).Checked Then
                selectedLocalAgencyIDs.Add(LocalAgencies.Item(i).LocalAgency.ID)
            End If
        Next
        Return ConvertToClinicLocation((From _Clinic In m_AllClinicsForUser Where selectedLocalAgencyIDs.Contains(_Clinic.Clinic.LocalAgencyID)).Distinct.ToList)
    End Function

    ''' <summary>
    ''' Rebuilds the selection from AppUser's current state agency, local agency and clinic by
    ''' writing backing fields directly, so none of the setter cascades or auto-selections run; the
    ''' default is marked as changed up front.
    ''' </summary>
    Private Sub InitializeSwitchClinic()

        GetAllWorkLocationsForUser()
        SetInitialDefaultLocationContext()
        IsDefaultLocationNotSetOrChanged = True

        ' Single requires exactly one matching entry and throws otherwise, so AppUser's selected
        ' state agency must be among the loaded state agencies; the same holds for the local
        ' agency and clinic below.
        Dim SelectedState = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = AppUser.SelectedStateAgency.ID).Single.StateAgency
        m_SelectedStateAgency = New StateAgencyVM(SelectedState)
        HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(m_SelectedStateAgency.ID)
        ' Only the level matching AppUser.LocationContext is marked selected, and it is written to
        ' the field, so the other levels are not cleared and no notification is raised.
        If AppUser.LocationContext = LocationContext.State Then
            m_IsStateAgencyLevelAccessSelected = True
        End If
        CheckDefaultState()

        m_LocalAgencies = ConvertToLocalAgencyLocation((From _LocalAgency As LocalAgencyVM In m_AllLocalAgenciesForUser Where _LocalAgency.LocalAgency.StateAgencyID = SelectedState.ID).Distinct.ToList)

        ' The local agency and clinic are optional; without a selected local agency the clinic
        ' list is not built here.
        If AppUser.SelectedLocalAgency IsNot Nothing Then
            Dim SelectedLocal = (From _LA In m_AllLocalAgenciesForUser Where _LA.ID = AppUser.SelectedLocalAgency.ID).Single
            m_SelectedLocalAgency = New LocalAgencyLocation(SelectedLocal)
            HasLocalAgencyLevelAccess = m_SpecialAccessLocalAgencyIDsForUser.Contains(m_SelectedLocalAgency.ID)
            If AppUser.LocationContext = LocationContext.Local Then
                m_IsLocalAgencyLevelAccessSelected = True
            End If
            CheckDefaultAgency()

            m_Clinics = ConvertToClinicLocation((From _Clinic As ClinicVM In m_AllClinicsForUser Where _Clinic.Clinic.LocalAgencyID = SelectedLocal.ID).Distinct.ToList)
        End If

        If AppUser.SelectedClinicLocation IsNot Nothing Then
            Dim SelectedClinicModel = (From _C In m_AllClinicsForUser Where _C.ID = AppUser.SelectedClinicLocation.ID).Single.Clinic
            m_SelectedClinic = New ClinicLocation(New ClinicVM(SelectedClinicModel))

            HasClinicLevelAccess = m_SpecialAccessClinicIDsForUser.Contains(m_SelectedClinic.ID)
            If AppUser.LocationContext = LocationContext.Clinic Then
                m_IsClinicLevelAccessSelected = True
            End If
            CheckDefaultClinic()
        End If

    End Sub

    ''' <summary>
    ''' Creates lists for GetWorkLocationListsForUser, copies the results onto the logged-in user,
    ''' and wraps them for binding; because the fields are Shared, this replaces the lists for every
    ''' instance.
    ''' </summary>
    Private Sub GetAllWorkLocationsForUser()

        Dim _ClinicsForUser As New List(Of Model.Clinic)
        Dim _LocalAgenciesForUser As New List(Of LocalAgency)
        Dim _StateAgenciesForUser As New List(Of StateAgency)
        ' The special-access lists are replaced before the call, so IDs from an earlier load
        ' cannot remain in them.
        m_SpecialAccessStateAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessLocalAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessClinicIDsForUser = New List(Of Integer)
        AppUser.GetWorkLocationListsForUser(AppUser.LoggedInUser.ID, _ClinicsForUser, _LocalAgenciesForUser, _StateAgenciesForUser, True, m_SpecialAccessClinicIDsForUser, m_SpecialAccessLocalAgencyIDsForUser, m_SpecialAccessStateAgencyIDsForUser)

        AppUser.LoggedInUser.AssignClinicsList(_ClinicsForUser)
        AppUser.LoggedInUser.AssignLocaAgencyList(_LocalAgenciesForUser)
        AppUser.LoggedInUser.AssignStateAgencyList(_StateAgenciesForUser)
        ' Only the state-level special-access IDs are copied onto the logged-in user; the local
        ' and clinic ID lists stay in this class's shared fields.
        AppUser.LoggedInUser.AssignSpecialAccessStateAgencyIDsList(m_SpecialAccessStateAgencyIDsForUser)

        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(_StateAgenciesForUser)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(_LocalAgenciesForUser)
        m_AllClinicsForUser = ConvertToClinicVM(_ClinicsForUser)
    End Sub

    ''' <summary>
    ''' Auto-selects and then runs OnLocationUpdated when the user has exactly one candidate at the
    ''' required level. The candidate must belong to the selected state agency and, for clinics, to
    ''' the lone local agency or to the selected one.
    ''' </summary>
    Private Sub CheckForSingleLocation()

        Select Case m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name
            Case LocationContext.Local.ToString
                If m_AllLocalAgenciesForUser.Count = 1 AndAlso m_AllLocalAgenciesForUser(0).LocalAgency.StateAgencyID = m_SelectedStateAgency.ID Then
                    ' Writes the backing field directly, so the clinic list and access flags that
                    ' the SelectedLocalAgency setter would rebuild are left as they were when
                    ' validation runs.
                    m_SelectedLocalAgency = New LocalAgencyLocation(m_AllLocalAgenciesForUser.FirstOrDefault)
                    OnLocationUpdated(Nothing)
                End If

            Case LocationContext.Clinic.ToString
                ' Example: with no local agency chosen, one local agency in the selected state and
                ' one clinic in that agency, both are selected; with two clinics nothing is chosen
                ' and the user must pick.
                If m_SelectedLocalAgency Is Nothing AndAlso m_AllLocalAgenciesForUser.Count = 1 AndAlso m_AllClinicsForUser.Count = 1 AndAlso
                    m_AllLocalAgenciesForUser(0).LocalAgency.StateAgencyID = m_SelectedStateAgency.ID AndAlso
                    m_AllClinicsForUser(0).Clinic.LocalAgencyID = m_AllLocalAgenciesForUser(0).ID Then
                    m_SelectedLocalAgency = New LocalAgencyLocation(m_AllLocalAgenciesForUser.FirstOrDefault)
                    m_SelectedClinic = New ClinicLocation(m_AllClinicsForUser.FirstOrDefault)
                    OnLocationUpdated(Nothing)

                ElseIf m_SelectedLocalAgency IsNot Nothing AndAlso m_SelectedClinic Is Nothing AndAlso m_AllClinicsForUser.Count = 1 AndAlso
                        m_AllClinicsForUser(0).Clinic.LocalAgencyID = m_SelectedLocalAgency.ID Then
                    ' Here the local agency is already chosen, so only a lone clinic that belongs
                    ' to it is picked.
                    m_SelectedClinic = New ClinicLocation(m_AllClinicsForUser.FirstOrDefault)
                    OnLocationUpdated(Nothing)

                Else
                    'User has multiple locations and has not yet picked a location
                End If
        End Select

    End Sub

    ''' <summary>
    ''' The Convert functions wrap each model object one to one, in input order; an empty input
    ''' gives an empty list.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(ByVal StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        Dim AllStateAgencies As New List(Of StateAgencyVM)
        For Each [StateAgency] In StateAgencies
            Dim _StateAgencyVM As New StateAgencyVM With {.StateAgency = StateAgency}
            AllStateAgencies.Add(_StateAgencyVM)
        Next
        Return AllStateAgencies
    End Function

    Private Function ConvertToLocalAgencyVM(ByVal LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim AllLocalAgencies As New List(Of LocalAgencyVM)
        For Each [LocalAgency] In LocalAgencies
            Dim _LocalAgencyVM As New LocalAgencyVM With {.LocalAgency = LocalAgency}
            AllLocalAgencies.Add(_LocalAgencyVM)
        Next
        Return AllLocalAgencies
    End Function

    Private Function ConvertToClinicVM(ByVal Clinics As List(Of Model.Clinic)) As List(Of ClinicVM)
        Dim AllClinics As New List(Of ClinicVM)
        For Each Clinic As Model.Clinic In Clinics
            Dim _ClinicVM As New ClinicVM With {.Clinic = Clinic}
            AllClinics.Add(_ClinicVM)
        Next
        Return AllClinics
    End Function

    ''' <summary>
    ''' Every clinic entry starts unchecked, so rebuilding the list always resets the user's clinic
    ''' checks.
    ''' </summary>
    Private Function ConvertToClinicLocation(ByVal Clinics As IList(Of ClinicVM)) As List(Of ClinicCheckboxList)
        Dim AllLocations As New List(Of ClinicCheckboxList)
        For Each Clinic As ClinicVM In Clinics
            Dim _ClinicLocation As New ClinicCheckboxList(False, Clinic)
            AllLocations.Add(_ClinicLocation)
        Next
        Return AllLocations
    End Function

    Private Function ConvertToLocalAgencyLocation(ByVal LocalAgencies As IList(Of LocalAgencyVM)) As List(Of LocalAgencyCheckboxList)
        Dim AllLocations As New List(Of LocalAgencyCheckboxList)
        For Each LocalAgency In LocalAgencies
            Dim _LocalAgency As New LocalAgencyCheckboxList(False, LocalAgency)
            AllLocations.Add(_LocalAgency)
        Next
        Return AllLocations
    End Function

    ''' <summary>
    ''' Picks the default's level by priority State, then Local, then Clinic, and counts a default
    ''' only if its ID is in the matching special-access list. Example: a default state agency
    ''' without special access plus a default local agency with it gives Local. If none qualifies,
    ''' the field keeps its previous value.
    ''' </summary>
    Private Sub SetInitialDefaultLocationContext()

        If AppUser.LoggedInUser.DefaultStateAgency IsNot Nothing AndAlso m_SpecialAccessStateAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultStateAgency.ID) Then
            m_DefaultLocationContext = LocationContext.State
        ElseIf AppUser.LoggedInUser.DefaultLocalAgency IsNot Nothing AndAlso m_SpecialAccessLocalAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultLocalAgency.ID) Then
            m_DefaultLocationContext = LocationContext.Local
        ElseIf AppUser.LoggedInUser.DefaultClinic IsNot Nothing AndAlso m_SpecialAccessClinicIDsForUser.Contains(AppUser.LoggedInUser.DefaultClinic.ID) Then
            m_DefaultLocationContext = LocationContext.Clinic
        End If

    End Sub


    ''' <summary>
    ''' The summary is shown exactly when any validation error remains, so clearing one field's
    ''' error hides the summary only if no others are left.
    ''' </summary>
    Private Sub CheckValidationSummaryVisibility()
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
    End Sub

#End Region

#Region " PUBLIC METHODS "

    ''' <summary>
    ''' Auto-selects a level only when no level is chosen yet and the special-access IDs total one
    ''' or all sit at a single level; it then picks the highest level the current selection allows.
    ''' Example: 0 state, 3 local, 0 clinic passes; 1 state and 2 clinic does not.
    ''' </summary>
    Private Sub SetLocationAccessLevel()
        Dim AccessibleLocationsForUser = m_SpecialAccessClinicIDsForUser.Count + m_SpecialAccessLocalAgencyIDsForUser.Count + m_SpecialAccessStateAgencyIDsForUser.Count

        ' The Not(... AndAlso ...) part is equivalent to the total equalling the clinic count or
        ' the local count; a total of 0 never passes.
        If AccessibleLocationsForUser = 1 OrElse (AccessibleLocationsForUser > 1 AndAlso (Not (AccessibleLocationsForUser <> m_SpecialAccessClinicIDsForUser.Count AndAlso AccessibleLocationsForUser <> m_SpecialAccessLocalAgencyIDsForUser.Count) OrElse AccessibleLocationsForUser = m_SpecialAccessStateAgencyIDsForUser.Count)) Then
            ' An existing level choice is never overridden; with no level access for the current
            ' selection, nothing is selected.
            If Not IsLocalAgencyLevelAccessSelected AndAlso Not IsStateAgencyLevelAccessSelected AndAlso Not IsClinicLevelAccessSelected Then
                If HasStateAgencyLevelAccess Then
                    IsStateAgencyLevelAccessSelected = True
                ElseIf HasLocalAgencyLevelAccess Then
                    IsLocalAgencyLevelAccessSelected = True
                ElseIf HasClinicLevelAccess Then
                    IsClinicLevelAccessSelected = True
                Else

                    Return
                End If
            Else

                Return
            End If
        Else

            Return
        End If

    End Sub

    ''' <summary>
    ''' Writes the chosen level's backing field before the location setters run, so the CheckDefault
    ''' calls inside those setters already see the level selected and can clear
    ''' IsDefaultLocationNotSetOrChanged; the field write also skips the level setter's clearing and
    ''' flagging.
    ''' </summary>
    Public Sub SelectDefaultLocation()

        Select Case m_DefaultLocationContext

            Case LocationContext.State
                m_IsStateAgencyLevelAccessSelected = True
                ' FirstOrDefault means a default state agency missing from the loaded list selects
                ' Nothing and clears the cascade.
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = AppUser.LoggedInUser.DefaultStateAgency.ID).FirstOrDefault

            Case LocationContext.Local
                m_IsLocalAgencyLevelAccessSelected = True
                Dim SelectedLocal = AppUser.LoggedInUser.DefaultLocalAgency
                ' The state agency must be set first: its setter rebuilds the local-agency list
                ' and selects the first entry, which the next lines then replace with the default
                ' local agency.
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = SelectedLocal.StateAgencyID).FirstOrDefault

                Dim localAgency = (From _LA In m_AllLocalAgenciesForUser Where _LA.ID = SelectedLocal.ID).FirstOrDefault
                SelectedLocalAgency = New LocalAgencyLocation(localAgency)

            Case LocationContext.Clinic
                m_IsClinicLevelAccessSelected = True
                Dim DefaultClinic = AppUser.LoggedInUser.DefaultClinic
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = DefaultClinic.LocalAgency.StateAgencyID).FirstOrDefault
                ' State, then local agency, then clinic are set in turn, each setter rebuilding
                ' the level below before the default replaces the automatic first choice.
                SelectedLocalAgency = New LocalAgencyLocation((From _LA In m_AllLocalAgenciesForUser Where _LA.ID = DefaultClinic.LocalAgencyID).FirstOrDefault)

                ' The clinic is wrapped from the default clinic model itself rather than looked up
                ' in the shared clinic list.
                Dim DefaultClinicVM = New ClinicVM With {.Clinic = DefaultClinic}
                SelectedClinic = New ClinicLocation(DefaultClinicVM)

            Case Else
                ' With no usable default, the first state agency is selected and the default is
                ' marked as not set.
                SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault
                IsDefaultLocationNotSetOrChanged = True

        End Select

    End Sub

    ''' <summary>
    ''' Acts only when the default context is State: matching both the default's ID and the state
    ''' level clears the flag, and anything else sets it. The context is State only when a default
    ''' state agency exists, so its ID can be read here.
    ''' </summary>
    Public Sub CheckDefaultState()
        If m_DefaultLocationContext = LocationContext.State Then
            If SelectedStateAgency.ID = AppUser.LoggedInUser.DefaultStateAgency.ID AndAlso IsStateAgencyLevelAccessSelected Then
                IsDefaultLocationNotSetOrChanged = False
            Else
                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule for local agencies. Example: default local agency 12 with the local level chosen;
    ''' selecting agency 12 gives False, and selecting agency 15 gives True.
    ''' </summary>
    Public Sub CheckDefaultAgency()
        If m_DefaultLocationContext = LocationContext.Local Then
            If SelectedLocalAgency.ID = AppUser.LoggedInUser.DefaultLocalAgency.ID AndAlso IsLocalAgencyLevelAccessSelected Then
                IsDefaultLocationNotSetOrChanged = False
            Else
                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule for clinics, comparing SelectedClinic.ID with the default clinic's ID.
    ''' </summary>
    Public Sub CheckDefaultClinic()
        If m_DefaultLocationContext = LocationContext.Clinic Then
            If SelectedClinic.ID = AppUser.LoggedInUser.DefaultClinic.ID AndAlso IsClinicLevelAccessSelected Then
                IsDefaultLocationNotSetOrChanged = False
            Else
                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared, so it needs no instance; it publishes the participant-services and vendor-services
    ''' location events with no payload.
    ''' </summary>
    Public Shared Sub UpdateAppUserPermissions()
        EventAggregatorservice.EventService.GetEvent(Of Events.NewLocationParticipantServicesEvent).Publish(Nothing)
        EventAggregatorservice.EventService.GetEvent(Of Events.NewLocationVendorServicesEvent).Publish(Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' Repeats the search only when results are already shown, refreshing them with the current
    ''' criteria; SearchCommand builds a new RelayCommand whose Execute calls OnSearch.
    ''' </summary>
    Private Sub OnPageLoad(ByVal e As Object)
        If m_OutreachOrganizationSearchResults IsNot Nothing AndAlso m_OutreachOrganizationSearchResults.Count > 0 Then
            SearchCommand.Execute(Nothing)
        End If

    End Sub

End Class
