' Drives a search screen for outreach campaigns: the user picks a state agency, checks local
' agencies and their clinics, fills in campaign fields, and runs a search whose results can be
' viewed or edited in a detail view reached by publishing navigation events. The user's work
' locations and special-access IDs are loaded into shared fields, and each selection setter
' filters them down the hierarchy, rebuilding the checkbox lists and the access-level and
' selected-level flags. Campaign filter properties write straight into one search-criteria object,
' which the search methods complete with the checked IDs. The constructor's call order matters,
' because choosing the default context reads the special-access lists that the load fills.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.EventHandler

Public Class OutreachCampaignManagement
    Inherits ViewModelBase

#Region "Member Variables"

    ''' <summary>
    ''' Holds the latest search results. OnRefreshResult empties it in place, and then both search
    ''' paths replace it with the list the search returns.
    ''' </summary>
    Private m_OutreachCampaigns As New List(Of OutreachCampaign)
    Private m_SelectedOutreachCampaign As OutreachCampaign
    Private m_PopupTitle As String
    Private m_CampaignName As String
    Private m_CampaignDescription As String
    Private m_CampaignID As Integer?
    Private m_CampaignStartDate As DateTime
    ''' <summary>
    ''' Backing store for the CampaignID, CampaignName, CampaignDescription and CampaignStartDate
    ''' properties. The search methods add the state agency and the checked local agency and clinic
    ''' IDs before passing it to SearchOutreachCampaigns, so its values carry forward from one
    ''' search to the next.
    ''' </summary>
    Private m_SearchCriteria As New OutreachCampaignSearchCriteria

    ''' <summary>
    ''' True when the chosen level and location do not match the user's saved default. The level
    ''' setters and the CheckDefault methods set it.
    ''' </summary>
    Private m_IsDefaultLocationNotSetOrChanged As Boolean

    ''' <summary>
    ''' Checkbox lists for the selected state agency's local agencies and their clinics. They are
    ''' Nothing when no state agency is selected, and each selection change replaces them rather
    ''' than editing them.
    ''' </summary>
    Private m_LocalAgencies As ObservableCollection(Of LocalAgencyCheckboxList)
    Private m_Clinics As ObservableCollection(Of ClinicCheckboxList)

    ''' <summary>
    ''' Current selection at each level. Changing a higher level clears the levels below it.
    ''' </summary>
    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyLocation
    Private m_SelectedClinic As ClinicLocation

    Private m_UpdateDefaultLocation As Boolean

    Private m_IsOKVisible As Boolean
    Private m_IsCancelVisible As Boolean
    Private m_IsGeneric1Visible As Boolean

    ''' <summary>
    ''' Shared by every instance and replaced as a whole by GetAllWorkLocationsForUser. A Nothing
    ''' state agency list is taken to mean that none of the three lists has been loaded.
    ''' </summary>
    Private Shared m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private Shared m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private Shared m_AllClinicsForUser As List(Of ClinicVM)

    ''' <summary>
    ''' IDs of the locations at each level where the user has special access. Whether the selected
    ''' location is in the list decides the matching access flag, and the three counts decide
    ''' whether SetLocationAccessLevel picks a level by itself.
    ''' </summary>
    Private Shared m_SpecialAccessStateAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessLocalAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessClinicIDsForUser As List(Of Integer)

    Private m_SelectLocationPromptMessage As String
    Private m_ShowSelectLocationPromptMessage As Boolean

    ''' <summary>
    ''' Which level is chosen. The setters keep at most one of the three true.
    ''' </summary>
    Private m_IsStateAgencyLevelAccessSelected As Boolean
    Private m_IsLocalAgencyLevelAccessSelected As Boolean
    Private m_IsClinicLevelAccessSelected As Boolean

    ''' <summary>
    ''' Whether the user has special access at the selected location of each level. Turning one off
    ''' also deselects that level.
    ''' </summary>
    Private m_HasClinicLevelAccess As Boolean
    Private m_HasStateAgencyLevelAccess As Boolean
    Private m_HasLocalAgencyLevelAccess As Boolean

    ''' <summary>
    ''' Level of the user's saved default location, decided by SetInitialDefaultLocationContext.
    ''' Each CheckDefault method acts only when this value matches its own level.
    ''' </summary>
    Private m_DefaultLocationContext As LocationContext

    ''' <summary>
    ''' The name of its LocationType picks which level OnLocationUpdated requires and which
    ''' single-location shortcut CheckForSingleLocation tries.
    ''' </summary>
    Private m_NavigateToPageOnRequiredLocationUpdate As NavPage

    ''' <summary>
    ''' Select-all flags for the local agency and clinic checkbox lists.
    ''' </summary>
    Private m_AllLocalAgencies As Boolean
    Private m_AllClinics As Boolean

    Private m_IsSearchResultsVisible As Boolean

    ''' <summary>
    ''' Detail object for the selected campaign, handed to the navigation payload for viewing and
    ''' editing.
    ''' </summary>
    Private m_SelectedOutreachCampaignDetail As OutreachCampaignDetail
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Loads the locations, restores the user's default selection, then forces the state-agency
    ''' level and lists every clinic of every listed local agency.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Must run first. SetInitialDefaultLocationContext reads the special-access lists this
        ' call creates, and SelectDefaultLocation filters the shared location lists it loads.
        GetAllWorkLocationsForUser()
        HelpLink = Help.Outreach_Campaign_Management

        SetInitialDefaultLocationContext()
        ' Works through the selection setters, so LocalAgencies and Clinics get built. The level
        ' flag for the default context is written to its backing field.
        SelectDefaultLocation()
        SetLocationAccessLevel()
        ' Setting the state level through its setter clears the local agency and clinic level
        ' flags, whatever the default context chose, and rechecks whether the default changed.
        IsStateAgencyLevelAccessSelected = True

        ' When the default was a local agency or clinic, the SelectedLocalAgency setter left only
        ' that agency's clinics. This rebuilds the list with the clinics of every listed local
        ' agency, in agency order. The list is assigned to the field, so no change notification is
        ' raised here.
        If LocalAgencies IsNot Nothing Then
            m_Clinics = New ObservableCollection(Of ClinicCheckboxList)
            For Each Agency As LocalAgencyLocation In LocalAgencies
                Dim agencyClinics As IEnumerable(Of ClinicVM)
                Dim filteredClinics As ObservableCollection(Of ClinicCheckboxList)
                Dim singleClinic As ClinicCheckboxList
                Dim LocalAgencyID As Integer = Agency.ID
                agencyClinics = m_AllClinicsForUser.Where(Function(_Clinic) _Clinic.Clinic.LocalAgencyID = LocalAgencyID)
                filteredClinics = ConvertToClinicLocation(agencyClinics.Distinct.ToList)
                For Each singleClinic In filteredClinics
                    m_Clinics.Add(singleClinic)
                Next
            Next
            ' The SelectedStateAgency setter may already have subscribed these items. Removing the
            ' handler before adding it leaves exactly one subscription per item, so one checkbox
            ' change runs CheckClinicsForSelectedLocalAgencies once.
            For i = 0 To LocalAgencies.Count - 1
                RemoveHandler LocalAgencies(i).IsCheckedChanged, AddressOf ListBox_SelectionChanged
                AddHandler LocalAgencies(i).IsCheckedChanged, AddressOf ListBox_SelectionChanged
            Next
        End If
    End Sub
#End Region

#Region "Property Methods"
    Public Property UpdateDefaultLocation() As Boolean
        Get
            Return m_UpdateDefaultLocation
        End Get
        Set(ByVal value As Boolean)
            m_UpdateDefaultLocation = value
        End Set
    End Property

    Public Property IsDefaultLocationNotSetOrChanged() As Boolean
        Get
            Return m_IsDefaultLocationNotSetOrChanged
        End Get
        Set(ByVal value As Boolean)
            m_IsDefaultLocationNotSetOrChanged = value
            RaisePropertyChanged("IsDefaultLocationNotSetOrChanged")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no notification. The level setters and the CheckDefault methods read the
    ''' field directly.
    ''' </summary>
    Public Property DefaultLocationContext() As LocationContext
        Get
            Return m_DefaultLocationContext
        End Get
        Set
            m_DefaultLocationContext = Value
        End Set
    End Property

    Public Property IsStateAgencyLevelAccessSelected() As Boolean
        Get
            Return m_IsStateAgencyLevelAccessSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsStateAgencyLevelAccessSelected = value
            ' Setting any level flag to True clears the other two through their setters. Those
            ' calls pass False and skip this branch, so there is no recursion. If the chosen level
            ' differs from the default context, the default is marked changed; CheckDefaultState
            ' recomputes it only when the default context is the state level.
            If value Then
                ClearValidationErrors("LocationType")
                IsLocalAgencyLevelAccessSelected = False
                IsClinicLevelAccessSelected = False
                If m_DefaultLocationContext <> LocationContext.StateAgency Then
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
            ' Same pattern as the state level, with CheckDefaultAgency deciding whether the
            ' default is kept.
            If value Then
                ClearValidationErrors("LocationType")
                IsStateAgencyLevelAccessSelected = False
                IsClinicLevelAccessSelected = False
                If m_DefaultLocationContext <> LocationContext.LocalAgency Then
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
            ' Same pattern as the state level, with CheckDefaultClinic deciding whether the
            ' default is kept.
            If value Then
                ClearValidationErrors("LocationType")
                IsLocalAgencyLevelAccessSelected = False
                IsStateAgencyLevelAccessSelected = False
                If m_DefaultLocationContext <> LocationContext.Clinic Then
                    IsDefaultLocationNotSetOrChanged = True
                End If
                CheckDefaultClinic()
            End If
            RaisePropertyChanged("IsClinicLevelAccessSelected")
        End Set
    End Property

    '-----------------Location Types Access Checks----------------------
    Public Property HasStateAgencyLevelAccess() As Boolean
        Get
            Return m_HasStateAgencyLevelAccess
        End Get
        Set(ByVal Value As Boolean)
            ' Losing access also drops the level choice, so a level the user cannot use never
            ' stays selected. Gaining access selects nothing by itself; SetLocationAccessLevel
            ' does that.
            m_HasStateAgencyLevelAccess = Value
            If Not Value Then
                IsStateAgencyLevelAccessSelected = False
            End If
            RaisePropertyChanged("HasStateAgencyLevelAccess")
        End Set
    End Property

    Public Property HasLocalAgencyLevelAccess() As Boolean
        Get
            Return m_HasLocalAgencyLevelAccess
        End Get
        Set(ByVal Value As Boolean)
            m_HasLocalAgencyLevelAccess = Value
            If Not Value Then
                IsLocalAgencyLevelAccessSelected = False
            End If
            RaisePropertyChanged("HasLocalAgencyLevelAccess")
        End Set
    End Property

    Public Property HasClinicLevelAccess() As Boolean
        Get
            Return m_HasClinicLevelAccess
        End Get
        Set(ByVal value As Boolean)
            m_HasClinicLevelAccess = value
            If Not value Then
                IsClinicLevelAccessSelected = False
            End If
            RaisePropertyChanged("HasClinicLevelAccess")
        End Set
    End Property

    Public ReadOnly Property IsStateAgencySelected() As Boolean
        Get
            Return m_SelectedStateAgency IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsLocalAgencySelected() As Boolean
        Get
            Return m_SelectedLocalAgency IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsClinicSelected() As Boolean
        Get
            Return m_SelectedClinic IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property StateAgencies() As List(Of StateAgencyVM)
        Get
            ' Loads the shared location lists on the first read if nothing has been loaded yet.
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllStateAgenciesForUser
        End Get
    End Property

    Public Property LocalAgencies() As ObservableCollection(Of LocalAgencyCheckboxList)
        Get
            Return m_LocalAgencies
        End Get
        Set(ByVal Value As ObservableCollection(Of LocalAgencyCheckboxList))
            m_LocalAgencies = Value
            RaisePropertyChanged("LocalAgencies")
        End Set
    End Property
    ''' <summary>
    ''' Checks or unchecks every local agency item. A Nothing list is skipped, and only the flag
    ''' changes.
    ''' </summary>
    Public Property AllLocalAgencies() As Boolean
        Get
            Return m_AllLocalAgencies
        End Get
        Set(ByVal value As Boolean)
            m_AllLocalAgencies = value

            ' Both branches guard against Nothing, which OnClear relies on after clearing the
            ' state agency.
            If m_AllLocalAgencies AndAlso LocalAgencies IsNot Nothing Then
                For Each Agency As LocalAgencyCheckboxList In LocalAgencies
                    Agency.Checked = True
                Next
            Else
                If LocalAgencies IsNot Nothing Then
                    For Each Agency As LocalAgencyCheckboxList In LocalAgencies
                        Agency.Checked = False
                    Next
                End If
            End If

            ' Raising both names refreshes the select-all box and the list it just changed.
            RaisePropertyChanged("AllLocalAgencies", "LocalAgencies")

        End Set
    End Property

    Public Property Clinics() As ObservableCollection(Of ClinicCheckboxList)
        Get
            Return m_Clinics
        End Get
        Set(ByVal Value As ObservableCollection(Of ClinicCheckboxList))
            m_Clinics = Value
            RaisePropertyChanged("Clinics")
        End Set
    End Property
    ''' <summary>
    ''' Same rule as AllLocalAgencies, applied to the clinic items.
    ''' </summary>
    Public Property AllClinics() As Boolean
        Get
            Return m_AllClinics
        End Get
        Set(ByVal Value As Boolean)
            m_AllClinics = Value
            If m_AllClinics AndAlso Clinics IsNot Nothing Then
                For Each clinicItem As ClinicCheckboxList In Clinics
                    clinicItem.Checked = True
                Next
            Else
                If Clinics IsNot Nothing Then
                    For Each clinicItem As ClinicCheckboxList In Clinics
                        clinicItem.Checked = False
                    Next
                End If
            End If

            RaisePropertyChanged("AllClinics", "Clinics")
        End Set
    End Property
    Public ReadOnly Property AllLocalAgenciesForUser() As List(Of LocalAgencyVM)
        Get
            ' Tests the state agency list rather than its own, because GetAllWorkLocationsForUser
            ' fills all three lists together.
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllLocalAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property AllClinicsForUser() As List(Of ClinicVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllClinicsForUser
        End Get
    End Property

    Public Property SelectedStateAgency() As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(value As StateAgencyVM)
            ' A non-null state agency rebuilds the lower levels from the shared lists. Lower
            ' selections and their access flags are reset, and LocalAgencies becomes the user's
            ' local agencies under this state agency, all unchecked. Example: with local agencies
            ' 7 and 8 under state agency 5 and agency 9 under state agency 6, choosing 5 lists 7
            ' and 8.
            m_SelectedStateAgency = value
            If m_SelectedStateAgency IsNot Nothing Then
                ' Clear out any pending validation errors, now that the state agency has been selected
                ClearValidationErrors("SelectedStateAgency")

                CheckValidationSummaryVisibility()

                Dim stateAgencyID As Integer = m_SelectedStateAgency.StateAgency.ID

                'reset lower level selections and access levels left from a previous state agency
                If m_SelectedLocalAgency IsNot Nothing Then
                    ' Fields are cleared directly, so the lower setters' list rebuilding does not
                    ' run. Only the access flags go through setters, which also drop their level
                    ' choice.
                    m_SelectedLocalAgency = Nothing
                    HasLocalAgencyLevelAccess = False
                End If
                If m_SelectedClinic IsNot Nothing Then
                    m_SelectedClinic = Nothing
                    HasClinicLevelAccess = False
                End If

                '----------------------Update selected stateagency's localagencies-------------------------------
                m_LocalAgencies = ConvertToLocalAgencyLocation(m_AllLocalAgenciesForUser.Where(Function(_LocalAgency) _LocalAgency.LocalAgency.StateAgencyID = stateAgencyID).Distinct.ToList)
                ' The items are new objects, so a plain AddHandler gives each one a single
                ' subscription.
                For i = 0 To m_LocalAgencies.Count - 1
                    AddHandler m_LocalAgencies(i).IsCheckedChanged, AddressOf ListBox_SelectionChanged
                Next

                '-------------------------------------------------------------------
                HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(m_SelectedStateAgency.StateAgency.ID)
                ' Clinics of all listed agencies are appended in local agency order, each agency's
                ' clinics filtered by LocalAgencyID. In the example, clinics under 7 come first,
                ' then clinics under 8.
                m_Clinics = New ObservableCollection(Of ClinicCheckboxList)
                For Each agency As LocalAgencyLocation In LocalAgencies
                    Dim LocalAgencyID As Integer = agency.ID
                    Dim agencyClinics As IEnumerable(Of ClinicVM)
                    Dim filteredClinics As ObservableCollection(Of ClinicCheckboxList)
                    Dim singleClinic As ClinicCheckboxList
                    agencyClinics = m_AllClinicsForUser.Where(Function(_Clinic) _Clinic.Clinic.LocalAgencyID = LocalAgencyID)
                    filteredClinics = ConvertToClinicLocation(agencyClinics.Distinct.ToList)
                    For Each singleClinic In filteredClinics
                        If m_Clinics Is Nothing Then m_Clinics = New ObservableCollection(Of ClinicCheckboxList)
                        m_Clinics.Add(singleClinic)
                    Next
                Next
                ' Runs after HasStateAgencyLevelAccess is set, so an automatic level choice can
                ' see state-level access. CheckDefaultState then compares the result against the
                ' default.
                SetLocationAccessLevel()
                CheckDefaultState()
            Else
                'reset lower level selected objects, access levels and lower level lists
                m_LocalAgencies = Nothing
                m_SelectedLocalAgency = Nothing
                m_Clinics = Nothing
                m_SelectedClinic = Nothing
                ' Dropping state-level access also deselects the state level. The select-all flags
                ' keep their values.
                HasStateAgencyLevelAccess = False

                RaisePropertyChanged("Clinics")
                RaisePropertyChanged("SelectedClinic")
            End If
            ' Raised in both branches, so every list and selection bound below refreshes,
            ' including those changed only through fields.
            RaisePropertyChanged("SelectedStateAgency", "SelectedLocalAgency", "SelectedClinic", "LocalAgencies", "Clinics")
        End Set
    End Property

    Public Property SelectedLocalAgency() As LocalAgencyLocation
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As LocalAgencyLocation)
            ' Narrows Clinics to this agency's clinics only, replacing the all-agency list that
            ' the state agency setter built.
            m_SelectedLocalAgency = value
            If m_SelectedLocalAgency IsNot Nothing Then
                ' Clear out any pending validation errors, now that the local agency has been selected
                ClearValidationErrors("SelectedLocalAgency")

                CheckValidationSummaryVisibility()

                Dim localAgencyID As Integer = m_SelectedLocalAgency.LocalAgency.ID

                '----------------------Update selected localAgency's clinics-------------------------------
                m_Clinics = ConvertToClinicLocation(m_AllClinicsForUser.Where(Function(_Clinic) _Clinic.Clinic.LocalAgencyID = localAgencyID).Distinct.ToList)
                '-------------------------------------------------------------------

                HasLocalAgencyLevelAccess = m_SpecialAccessLocalAgencyIDsForUser.Contains(m_SelectedLocalAgency.LocalAgency.ID)
                SetLocationAccessLevel()
                CheckDefaultAgency()
                ' Selects the first clinic through the setter, which updates clinic-level access.
                ' With no clinics the setter receives Nothing, and clinic access is turned off.
                SelectedClinic = m_Clinics.FirstOrDefault
            Else
                'reset lower level selected objects, access levels and lower level lists
                m_Clinics = Nothing
                m_SelectedClinic = Nothing
                ' Clearing local-agency access also deselects that level.
                HasLocalAgencyLevelAccess = False

            End If
            RaisePropertyChanged("SelectedLocalAgency", "SelectedClinic", "Clinics")
        End Set
    End Property
    Public Property SelectedClinic() As ClinicLocation
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal value As ClinicLocation)
            m_SelectedClinic = value
            If m_SelectedClinic IsNot Nothing Then
                ' Clear out any pending validation errors, now that the clinic has been selected
                ClearValidationErrors("SelectedClinic")

                CheckValidationSummaryVisibility()

                ' Clinic-level access is granted only when this clinic's ID is in the
                ' special-access list. SetLocationAccessLevel may then pick a level.
                HasClinicLevelAccess = m_SpecialAccessClinicIDsForUser.Contains(m_SelectedClinic.Clinic.ID)
                SetLocationAccessLevel()
                CheckDefaultClinic()

            Else
                'reset access levels and lower level lists
                HasClinicLevelAccess = False
            End If
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property

    Public Property IsSearchResultsVisible() As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
    End Property

    Public Property OutreachCampaigns() As List(Of OutreachCampaign)
        Get
            Return m_OutreachCampaigns
        End Get
        Set(value As List(Of OutreachCampaign))
            m_OutreachCampaigns = value
            RaisePropertyChanged("OutreachCampaigns")
        End Set
    End Property

    Public Property SelectedOutreachCampaign() As OutreachCampaign
        Get
            Return m_SelectedOutreachCampaign
        End Get
        Set(value As OutreachCampaign)
            m_SelectedOutreachCampaign = value
            ' Each non-null selection builds a new detail object with True. Setting Nothing leaves
            ' SelectedOutreachCampaignDetail unchanged.
            If value IsNot Nothing Then
                SelectedOutreachCampaignDetail = New OutreachCampaignDetail(m_SelectedOutreachCampaign, True)
            End If
            RaisePropertyChanged("SelectedOutreachCampaign", "SelectedOutreachCampaignDetail")
        End Set
    End Property

    Public Property SelectedOutreachCampaignDetail() As OutreachCampaignDetail
        Get
            Return m_SelectedOutreachCampaignDetail
        End Get
        Set(value As OutreachCampaignDetail)
            ' No change notification here; the SelectedOutreachCampaign setter raises it for this
            ' property.
            m_SelectedOutreachCampaignDetail = value
        End Set
    End Property

    Public Property PopupTitle() As String
        Get
            Return m_PopupTitle
        End Get
        Set(ByVal value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property
    ''' <summary>
    ''' This property and the three campaign properties below keep their values only in
    ''' m_SearchCriteria. Whatever is entered is therefore sent by the next search or refresh.
    ''' </summary>
    Public Property CampaignID() As Integer?
        Get
            If m_SearchCriteria.ID = Nothing Then
                Return Nothing
            Else
                Return m_SearchCriteria.ID
            End If
        End Get
        Set(ByVal value As Integer?)
            If value.HasValue Then
                m_SearchCriteria.ID = value.Value

            Else
                m_SearchCriteria.ID = Nothing
            End If
            RaisePropertyChanged("CampaignID")
        End Set
    End Property
    Public Property CampaignName() As String
        Get
            Return m_SearchCriteria.Name
        End Get
        Set(ByVal value As String)
            m_SearchCriteria.Name = value
            RaisePropertyChanged("CampaignName")

        End Set
    End Property
    Public Property CampaignDescription() As String
        Get
            Return m_SearchCriteria.Description
        End Get
        Set(ByVal value As String)
            m_SearchCriteria.Description = value
            RaisePropertyChanged("CampaignDescription")

        End Set
    End Property
    Public Property CampaignStartDate() As Date?
        Get
            Return m_SearchCriteria.StartDate
        End Get
        Set(ByVal value As Date?)
            ' A null date is stored as Nothing, so OnClear's reset removes the start-date filter
            ' from the criteria.
            If value.HasValue Then
                m_SearchCriteria.StartDate = value
            Else
                m_SearchCriteria.StartDate = Nothing
            End If


            RaisePropertyChanged("CampaignStartDate")
        End Set
    End Property
#End Region

#Region "Command Properties"

    Public ReadOnly Property SearchCommand() As ICommand
        Get
            ' Each read builds a new RelayCommand around the handler; no command object is kept.
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property AddNewCampaignCommand() As ICommand
        Get
            ' Enabled only when the SecurityManager check for this permission, with the flag True,
            ' passes. The same check gates editing.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnAddNewCampaignCommand),
                                    Function() SecurityManager.HasAccess(60048, True))
        End Get
    End Property

    Public ReadOnly Property ViewOutreachCampaignCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewOutreachCampaignCommand)
        End Get
    End Property

    Public ReadOnly Property EditOutreachCampaignCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnEditOutreachCampaignCommand),
                                    Function() SecurityManager.HasAccess(60048, True))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region "Helper Methods"

    Private Sub ListBox_SelectionChanged()
        CheckClinicsForSelectedLocalAgencies()
    End Sub
    ''' <summary>
    ''' Copies each local agency's checked state onto its clinics. Example: agency 7 checked and 8
    ''' unchecked, with clinic 101 under 7 and 102 under 8, leaves 101 checked and 102 unchecked.
    ''' Clinics of agencies not in LocalAgencies keep their state. Both collections must be
    ''' non-null, because they are enumerated without checks.
    ''' </summary>
    Public Sub CheckClinicsForSelectedLocalAgencies()
        Dim tempClinicList As ObservableCollection(Of ClinicCheckboxList) = Clinics
        ' Clearing Clinics and then assigning the same collection back raises two change
        ' notifications, so a bound list rebinds and shows the new check states.
        Clinics = Nothing

        For Each agency As LocalAgencyCheckboxList In LocalAgencies
            For Each clinicItem As ClinicCheckboxList In tempClinicList
                If clinicItem.Clinic.LocalAgencyID = agency.ID Then
                    clinicItem.Checked = IIf(agency.Checked, True, False)
                End If
            Next
        Next

        Clinics = tempClinicList
    End Sub

    ''' <summary>
    ''' Rebuilds the selection from AppUser's currently selected state agency, local agency and
    ''' clinic. It writes fields directly, so the setters' list rebuilding and validation do not
    ''' run; only the access flags go through setters. Single throws unless exactly one loaded
    ''' location matches each selected ID.
    ''' </summary>
    Private Sub InitializeSwitchClinic()
        GetAllWorkLocationsForUser()
        SetInitialDefaultLocationContext()
        IsDefaultLocationNotSetOrChanged = True

        ' The state agency must be in the freshly loaded list; its model is wrapped in a new view
        ' model.
        Dim switchStateAgency As StateAgency = m_AllStateAgenciesForUser.Where(Function(_SA) _SA.ID = AppUser.SelectedStateAgency.ID).Single.StateAgency
        m_SelectedStateAgency = New StateAgencyVM(switchStateAgency)
        HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(m_SelectedStateAgency.ID)
        If AppUser.LocationContext = LocationContext.StateAgency Then
            m_IsStateAgencyLevelAccessSelected = True
        End If
        CheckDefaultState()
        ' Local agencies are listed for the state agency. Clinics is rebuilt only when AppUser has
        ' a selected local agency, and then only for that agency.
        m_LocalAgencies = ConvertToLocalAgencyLocation(m_AllLocalAgenciesForUser.Where(Function(_LocalAgency) _LocalAgency.LocalAgency.StateAgencyID = switchStateAgency.ID).Distinct.ToList)

        If AppUser.SelectedLocalAgency IsNot Nothing Then
            Dim switchLocalAgency As LocalAgencyVM = m_AllLocalAgenciesForUser.Where(Function(_LA) _LA.ID = AppUser.SelectedLocalAgency.ID).Single
            m_SelectedLocalAgency = New LocalAgencyLocation(switchLocalAgency)
            HasLocalAgencyLevelAccess = m_SpecialAccessLocalAgencyIDsForUser.Contains(m_SelectedLocalAgency.ID)
            If AppUser.LocationContext = LocationContext.LocalAgency Then
                m_IsLocalAgencyLevelAccessSelected = True
            End If
            CheckDefaultAgency()
            m_Clinics = ConvertToClinicLocation(m_AllClinicsForUser.Where(Function(_Clinic) _Clinic.Clinic.LocalAgencyID = switchLocalAgency.ID).Distinct.ToList)
        End If

        If AppUser.SelectedClinicLocation IsNot Nothing Then
            Dim switchClinic = m_AllClinicsForUser.Where(Function(_C) _C.ID = AppUser.SelectedClinicLocation.ID).Single.Clinic
            m_SelectedClinic = New ClinicLocation(New ClinicVM(switchClinic))
            HasClinicLevelAccess = m_SpecialAccessClinicIDsForUser.Contains(m_SelectedClinic.ID)
            If AppUser.LocationContext = LocationContext.Clinic Then
                m_IsClinicLevelAccessSelected = True
            End If
            CheckDefaultClinic()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the user's work locations and special-access IDs, pushes them onto the logged-in
    ''' user, and replaces the shared view-model lists for all instances.
    ''' </summary>
    Private Sub GetAllWorkLocationsForUser()
        Dim userClinicList As New List(Of Model.Clinic)
        Dim userLocalAgencyList As New List(Of LocalAgency)
        Dim userStateAgencyList As New List(Of StateAgency)

        ' Fresh lists are handed to the load call, so IDs from a previous load are not carried
        ' over. The same list objects are then given to the logged-in user.
        m_SpecialAccessStateAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessLocalAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessClinicIDsForUser = New List(Of Integer)

        'Get all clinics, local agencies and state agencies the user has access to.
        AppUser.GetWorkLocationListsForUser(AppUser.LoggedInUser.ID, userClinicList, userLocalAgencyList, userStateAgencyList, True, m_SpecialAccessClinicIDsForUser, m_SpecialAccessLocalAgencyIDsForUser, m_SpecialAccessStateAgencyIDsForUser)
        AppUser.LoggedInUser.AssignClinicsList(userClinicList)
        AppUser.LoggedInUser.AssignLocaAgencyList(userLocalAgencyList)
        AppUser.LoggedInUser.AssignStateAgencyList(userStateAgencyList)
        AppUser.LoggedInUser.AssignSpecialAccessStateAgencyIDsList(m_SpecialAccessStateAgencyIDsForUser)

        ' Wrapping happens after the load, keeping the order in which the load returned the
        ' locations.
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(userStateAgencyList)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(userLocalAgencyList)
        m_AllClinicsForUser = ConvertToClinicVM(userClinicList)
    End Sub
    ''' <summary>
    ''' Auto-selects the only possible location for the target page's level, then runs validation.
    ''' Example: for a clinic-level target with no local agency selected, one local agency under the
    ''' selected state agency and one clinic under it, both are filled. With a local agency already
    ''' selected, only a single matching clinic is filled. Fields are set directly, so lists and
    ''' access flags are not rebuilt.
    ''' </summary>
    Private Sub CheckForSingleLocation()
        Dim TargetLocationContext As String
        TargetLocationContext = m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name

        ' The target level is matched by comparing the type name with the LocalAgency and Clinic
        ' member names of LocationContext. Once the count checks pass, m_SelectedStateAgency.ID is
        ' read, so a state agency must be selected by then.
        Select Case TargetLocationContext
            Case LocationContext.LocalAgency.ToString()
                If m_AllLocalAgenciesForUser.Count = 1 AndAlso m_AllLocalAgenciesForUser(0).LocalAgency.StateAgencyID = m_SelectedStateAgency.ID Then
                    m_SelectedLocalAgency = New LocalAgencyLocation(m_AllLocalAgenciesForUser.FirstOrDefault)
                    OnLocationUpdated(Nothing)
                End If
            Case LocationContext.Clinic.ToString()
                If m_SelectedLocalAgency Is Nothing AndAlso m_AllLocalAgenciesForUser.Count = 1 AndAlso m_AllClinicsForUser.Count = 1 AndAlso m_AllLocalAgenciesForUser(0).LocalAgency.StateAgencyID = m_SelectedStateAgency.ID AndAlso m_AllClinicsForUser(0).Clinic.LocalAgencyID = m_AllLocalAgenciesForUser(0).ID Then
                    m_SelectedLocalAgency = New LocalAgencyLocation(m_AllLocalAgenciesForUser.FirstOrDefault())
                    m_SelectedClinic = New ClinicLocation(m_AllClinicsForUser.FirstOrDefault())
                    OnLocationUpdated(Nothing)
                ElseIf m_SelectedLocalAgency IsNot Nothing AndAlso m_SelectedClinic Is Nothing AndAlso m_AllClinicsForUser.Count = 1 AndAlso m_AllClinicsForUser(0).Clinic.LocalAgencyID = m_SelectedLocalAgency.ID Then
                    m_SelectedClinic = New ClinicLocation(m_AllClinicsForUser.FirstOrDefault)
                    OnLocationUpdated(Nothing)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Validates the chosen location for the target page, stopping at the first failure so only one
    ''' error is added and the summary is shown. A state agency is always required. A local agency
    ''' or clinic is required when the target level asks for one. A level choice is required
    ''' whenever the user has access at any level. With no failure, errors stay cleared and the
    ''' summary stays hidden.
    ''' </summary>
    Private Sub OnLocationUpdated(ByVal NavigateTo As Object)
        'clear validation errors
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False

        ' True when any of the three level flags is set, computed before the checks.
        Dim defaultLevel As Boolean = IsStateAgencyLevelAccessSelected OrElse IsLocalAgencyLevelAccessSelected OrElse IsClinicLevelAccessSelected


        If SelectedStateAgency Is Nothing Then
            AddValidationError("SelectedStateAgency", StringTable.Clinic.ValidationErrorMessages.StateAgencyRequired, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
            Exit Sub
        End If
        Select Case m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name
            Case LocationContext.LocalAgency.ToString()
                If SelectedLocalAgency Is Nothing Then
                    AddValidationError("SelectedLocalAgency", StringTable.Clinic.ValidationErrorMessages.LocalAgencyRequired, MessageType.Erratum)
                    IsValidationErrorSummaryVisible = True
                    Exit Sub
                End If
            Case LocationContext.Clinic.ToString()
                If SelectedClinic Is Nothing Then
                    AddValidationError("SelectedClinic", StringTable.Clinic.ValidationErrorMessages.ClinicRequired, MessageType.Erratum)
                    IsValidationErrorSummaryVisible = True
                    Exit Sub
                End If
        End Select
        ' A missing level choice is an error only if some level can actually be chosen. With no
        ' access at any level, no level is required.
        If defaultLevel = False Then
            If HasStateAgencyLevelAccess OrElse HasLocalAgencyLevelAccess OrElse HasClinicLevelAccess Then
                AddValidationError("LocationType", StringTable.Clinic.ValidationErrorMessages.LocationTypeRequired, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' Wraps each model in a new view model, keeping order; an empty input gives an empty list.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        Dim StateAgencyVMList As New List(Of StateAgencyVM)
        Dim sa As StateAgencyVM

        For Each agency As StateAgency In StateAgencies
            sa = New StateAgencyVM() With {.StateAgency = agency}
            StateAgencyVMList.Add(sa)
        Next

        Return StateAgencyVMList
    End Function

    ''' <summary>
    ''' Same wrapping for local agencies, keeping order.
    ''' </summary>
    Private Function ConvertToLocalAgencyVM(LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim LocalList As New List(Of LocalAgencyVM)
        Dim LocalAgencyVMInstance As LocalAgencyVM

        For Each agency As LocalAgency In LocalAgencies
            LocalAgencyVMInstance = New LocalAgencyVM()
            LocalAgencyVMInstance.LocalAgency = agency
            LocalList.Add(LocalAgencyVMInstance)
        Next

        Return LocalList
    End Function
    ''' <summary>
    ''' Same wrapping for clinics, keeping order.
    ''' </summary>
    Private Function ConvertToClinicVM(Clinics As List(Of Model.Clinic)) As List(Of ClinicVM)
        Dim ClinicVMList As New List(Of ClinicVM)
        Dim ClinicVMInstance As ClinicVM

        For Each clinicModel As Model.Clinic In Clinics
            ClinicVMInstance = New ClinicVM()
            ClinicVMInstance.Clinic = clinicModel
            ClinicVMList.Add(ClinicVMInstance)
        Next

        Return ClinicVMList
    End Function
    ''' <summary>
    ''' Each clinic becomes an unchecked checkbox item, in input order.
    ''' </summary>
    Private Function ConvertToClinicLocation(Clinics As IList(Of ClinicVM)) As ObservableCollection(Of ClinicCheckboxList)
        Dim ClinicList As New ObservableCollection(Of ClinicCheckboxList)

        For Each clinicItem As ClinicVM In Clinics

            ClinicList.Add(New ClinicCheckboxList(False, clinicItem))
        Next

        Return ClinicList
    End Function
    ''' <summary>
    ''' Each local agency becomes an unchecked checkbox item, in input order.
    ''' </summary>
    Private Function ConvertToLocalAgencyLocation(LocalAgencies As IList(Of LocalAgencyVM)) As ObservableCollection(Of LocalAgencyCheckboxList)
        Dim LocalAgencyLocationList As New ObservableCollection(Of LocalAgencyCheckboxList)

        For Each agency As LocalAgencyVM In LocalAgencies

            LocalAgencyLocationList.Add(New LocalAgencyCheckboxList(False, agency))
        Next

        Return LocalAgencyLocationList
    End Function

    ''' <summary>
    ''' Picks the level of the user's saved default, trying state agency, then local agency, then
    ''' clinic. A level is accepted only when the default location at that level is in the
    ''' special-access IDs. Example: a default state agency without special access plus a default
    ''' local agency with it gives LocalAgency. If no level qualifies, the field is left unchanged.
    ''' </summary>
    Private Sub SetInitialDefaultLocationContext()
        If AppUser.LoggedInUser.DefaultStateAgency IsNot Nothing AndAlso m_SpecialAccessStateAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultStateAgency.ID) Then
            m_DefaultLocationContext = LocationContext.StateAgency
        ElseIf AppUser.LoggedInUser.DefaultLocalAgency IsNot Nothing AndAlso m_SpecialAccessLocalAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultLocalAgency.ID) Then
            m_DefaultLocationContext = LocationContext.LocalAgency
        ElseIf AppUser.LoggedInUser.DefaultClinic IsNot Nothing AndAlso m_SpecialAccessClinicIDsForUser.Contains(AppUser.LoggedInUser.DefaultClinic.ID) Then
            m_DefaultLocationContext = LocationContext.Clinic
        End If
    End Sub
    Private Sub CheckValidationSummaryVisibility()

        ' Shows the error summary exactly when validation errors remain, for example when a
        ' selection clears its own error while others are still pending.
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Picks a level automatically when the special-access IDs leave no doubt and no level is
    ''' chosen yet: either one ID in total, or every ID at the same level. Example: clinic IDs 3 and
    ''' 4 alone total 2, which equals the clinic count, so it qualifies. Clinic 3 plus local agency
    ''' 7 also totals 2 but matches no single count. A total of zero never qualifies. State access
    ''' wins over local agency access, which wins over clinic access.
    ''' </summary>
    Private Sub SetLocationAccessLevel()
        Dim TotalSpecialAccessCount As Integer

        TotalSpecialAccessCount = m_SpecialAccessClinicIDsForUser.Count +
            m_SpecialAccessLocalAgencyIDsForUser.Count +
            m_SpecialAccessStateAgencyIDsForUser.Count

        If TotalSpecialAccessCount = 1 OrElse
            (TotalSpecialAccessCount > 1 AndAlso
            (TotalSpecialAccessCount = m_SpecialAccessClinicIDsForUser.Count OrElse
            TotalSpecialAccessCount = m_SpecialAccessLocalAgencyIDsForUser.Count OrElse
            TotalSpecialAccessCount = m_SpecialAccessStateAgencyIDsForUser.Count)) Then
            If Not (IsLocalAgencyLevelAccessSelected OrElse
                IsStateAgencyLevelAccessSelected OrElse
                IsClinicLevelAccessSelected) Then
                If HasStateAgencyLevelAccess Then
                    IsStateAgencyLevelAccessSelected = True
                ElseIf HasLocalAgencyLevelAccess Then
                    IsLocalAgencyLevelAccessSelected = True
                ElseIf HasClinicLevelAccess Then
                    IsClinicLevelAccessSelected = True
                End If
            End If
        End If
    End Sub

    Public Sub CheckDefaultState()
        ' Acts only when the default context is the state level. The default counts as kept only
        ' when the selected state agency is the user's default and the state level is chosen. Any
        ' other case, including no selection, marks it changed.
        If m_DefaultLocationContext = LocationContext.StateAgency Then
            If SelectedStateAgency Is Nothing Then
                IsDefaultLocationNotSetOrChanged = True

            Else
                If (SelectedStateAgency.ID = AppUser.LoggedInUser.DefaultStateAgency.ID) AndAlso IsStateAgencyLevelAccessSelected = True Then
                    IsDefaultLocationNotSetOrChanged = False
                Else
                    IsDefaultLocationNotSetOrChanged = True

                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' With no selected local agency while the default context is LocalAgency, the default is
    ''' reported as changed.
    ''' </summary>
    Public Sub CheckDefaultAgency()
        If m_DefaultLocationContext = LocationContext.LocalAgency Then
            ' A match needs the user's default local agency ID and the local-agency level chosen;
            ' either mismatch marks the default changed.
            If SelectedLocalAgency IsNot Nothing AndAlso (SelectedLocalAgency.ID = AppUser.LoggedInUser.DefaultLocalAgency.ID) AndAlso IsLocalAgencyLevelAccessSelected = True Then
                IsDefaultLocationNotSetOrChanged = False
            Else
                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' With no selected clinic while the default context is Clinic, the default is reported as
    ''' changed.
    ''' </summary>
    Public Sub CheckDefaultClinic()
        If m_DefaultLocationContext = LocationContext.Clinic Then
            ' A match needs the user's default clinic ID and the clinic level chosen; either
            ' mismatch marks the default changed.
            If SelectedClinic IsNot Nothing AndAlso (SelectedClinic.ID = AppUser.LoggedInUser.DefaultClinic.ID) AndAlso IsClinicLevelAccessSelected = True Then
                IsDefaultLocationNotSetOrChanged = False
            Else
                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the default location by writing the level flag's backing field, so the other levels
    ''' are not cleared and no default check runs. It then sets the selections top-down through the
    ''' setters. Order matters: SelectedStateAgency resets lower selections, so it must run before
    ''' SelectedLocalAgency and SelectedClinic.
    ''' </summary>
    Public Sub SelectDefaultLocation()
        Select Case m_DefaultLocationContext
            Case LocationContext.StateAgency
                m_IsStateAgencyLevelAccessSelected = True
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = AppUser.LoggedInUser.DefaultStateAgency.ID).FirstOrDefault()
            Case LocationContext.LocalAgency
                m_IsLocalAgencyLevelAccessSelected = True
                Dim DefaultLocalAgency As LocalAgency = AppUser.LoggedInUser.DefaultLocalAgency
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = DefaultLocalAgency.StateAgencyID).FirstOrDefault()


                Dim defaultLocalAgencyVM = (From _LA In m_AllLocalAgenciesForUser Where _LA.ID = DefaultLocalAgency.ID).FirstOrDefault()
                SelectedLocalAgency = New LocalAgencyLocation(defaultLocalAgencyVM)
            Case LocationContext.Clinic
                m_IsClinicLevelAccessSelected = True

                Dim DefaultClinic As Model.Clinic = AppUser.LoggedInUser.DefaultClinic

                ' The state agency is found through the clinic's own local agency. The
                ' SelectedLocalAgency setter first selects that agency's first clinic, and the
                ' next assignment replaces it with the default clinic.
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = DefaultClinic.LocalAgency.StateAgencyID).FirstOrDefault()
                Dim defaultLocalAgencyVM = (From _LA In m_AllLocalAgenciesForUser Where _LA.ID = DefaultClinic.LocalAgencyID).FirstOrDefault()
                SelectedLocalAgency = New LocalAgencyLocation(defaultLocalAgencyVM)
                Dim defaultClinicVM = New ClinicVM() With {.Clinic = DefaultClinic}
                SelectedClinic = New ClinicLocation(defaultClinicVM)


            Case Else
                ' No qualifying default level, so the selection stays empty and the default is
                ' reported as not set.
                IsDefaultLocationNotSetOrChanged = True
        End Select
    End Sub
#End Region

#Region "Outreach Campaign Search Handlers"

    Private Sub OnAddNewCampaignCommand(ByVal param As Object)

        ' Navigates to the detail view by publishing only the view name, with no campaign
        ' attached.
        Dim vendorServices As VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)()
        vendorServices.Publish("OutreachCampaignDetail")

    End Sub

    Private Sub OnViewOutreachCampaignCommand(ByVal param As Object)
        Dim VendorServices As VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)()

        ' A fresh detail built with False replaces the one made on selection. This screen's
        ' MessageBoxVM is set to the detail's.
        SelectedOutreachCampaignDetail = New OutreachCampaignDetail(Me.SelectedOutreachCampaign, False)
        MessageBoxVM = SelectedOutreachCampaignDetail.MessageBoxVM

        VendorServices.Publish(New NavMgrNavigationPayload() With {
            .View = "OutreachCampaignDetail",
            .ViewModel = SelectedOutreachCampaignDetail
            })
    End Sub
    Private Sub OnEditOutreachCampaignCommand(ByVal param As Object)
        ' Editing reuses the detail built when the campaign was selected. A RefreshResults event
        ' from it reruns the search through OnRefreshResult. With no detail, nothing happens.
        If SelectedOutreachCampaignDetail IsNot Nothing Then
            AddHandler SelectedOutreachCampaignDetail.RefreshResults, AddressOf OnRefreshResult
        Else
            Exit Sub
        End If
        MessageBoxVM = SelectedOutreachCampaignDetail.MessageBoxVM

        Dim VendorServices As VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)()

        VendorServices.Publish(New NavMgrNavigationPayload() With {
            .View = "OutreachCampaignDetail",
            .ViewModel = SelectedOutreachCampaignDetail
            })
    End Sub

    ''' <summary>
    ''' Reruns the search synchronously after an edit, using the current criteria and checked items.
    ''' A missing list sends Nothing for that ID filter, while a list with nothing checked sends an
    ''' empty list.
    ''' </summary>
    Private Sub OnRefreshResult()
        'Refresh the results after edit
        Dim campaigns As List(Of OutreachCampaign)
        Dim localAgcenyLIsts As List(Of Integer) = New List(Of Integer)
        Dim Clinicslist As List(Of Integer) = New List(Of Integer)
        ' Empties the current results in place before the new list replaces them.
        OutreachCampaigns.Clear()
        If LocalAgencies IsNot Nothing Then
            localAgcenyLIsts = (From _LocalAgency In LocalAgencies Where _LocalAgency.Checked = True Select _LocalAgency.ID).ToList()
            m_SearchCriteria.LocalAgencyIDs = localAgcenyLIsts
        Else
            m_SearchCriteria.LocalAgencyIDs = Nothing
        End If

        If Clinics IsNot Nothing Then
            Clinicslist = (From _Clinic In Clinics Where _Clinic.Checked = True Select _Clinic.ID).ToList()
            m_SearchCriteria.ClinicIDs = Clinicslist
        Else
            m_SearchCriteria.ClinicIDs = Nothing
        End If

        If SelectedStateAgency IsNot Nothing Then
            m_SearchCriteria.StateAgencyID = SelectedStateAgency.ID
        End If

        campaigns = OutreachCampaign.SearchOutreachCampaigns(m_SearchCriteria)

        ' An empty result posts a status message, and the empty list still replaces the results.
        If (campaigns.Count = 0) Then
            PostStatusMessage(StringTable.OutreachCampaign.InformationalMessages.NoMatchRecord)
        End If


        OutreachCampaigns = campaigns

    End Sub
    Private Sub OnSearch(ByVal Paramater As Object)
        ' Marks the page as loading and runs OnThreadedSearch through StartAsynchronousTasks with
        ' the command parameter. OnThreadedSearch resets the flag when it finishes.
        IsPageLoading = True
        StartAsynchronousTasks(New System.Tuple(Of Action(Of Object), Object)() {
                               New System.Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Paramater)
                               })

    End Sub

    ''' <summary>
    ''' Gathers the checked IDs, completes the criteria and searches. Example: local agencies 7
    ''' checked and 8 unchecked give LocalAgencyIDs of [7]. A Nothing list gives Nothing rather than
    ''' an empty list.
    ''' </summary>
    Private Sub OnThreadedSearch(ByVal Paramater As Object)
        Dim campaigns As List(Of OutreachCampaign)
        Dim LocalAgenciesList As List(Of Integer) = Nothing
        Dim ClinicList As List(Of Integer) = Nothing

        If LocalAgencies IsNot Nothing Then
            LocalAgenciesList = (From _LocalAgency In LocalAgencies Where _LocalAgency.Checked = True Select _LocalAgency.ID).ToList()
        End If

        If Clinics IsNot Nothing Then
            ClinicList = (From _Clinic In Clinics Where _Clinic.Checked = True Select _Clinic.ID).ToList()
        End If

        m_SearchCriteria.LocalAgencyIDs = LocalAgenciesList
        m_SearchCriteria.ClinicIDs = ClinicList
        ' The state agency ID is set, or cleared when none is selected, so a previous search's
        ' agency does not carry over.
        If SelectedStateAgency IsNot Nothing Then
            m_SearchCriteria.StateAgencyID = SelectedStateAgency.ID
        Else
            m_SearchCriteria.StateAgencyID = Nothing
        End If

        campaigns = OutreachCampaign.SearchOutreachCampaigns(m_SearchCriteria)

        ' An empty result posts a status message, and the empty list still replaces the previous
        ' results.
        If (campaigns.Count = 0) Then
            PostStatusMessage(StringTable.OutreachCampaign.InformationalMessages.NoMatchRecord)
        End If

        OutreachCampaigns = campaigns

        ' Results stay hidden until the first search finishes.
        IsSearchResultsVisible = True

        IsPageLoading = False
    End Sub

    Private Sub OnClear(ByVal Paramater As Object)
        ' Resets each campaign field in m_SearchCriteria, drops the whole location selection
        ' through the SelectedStateAgency setter, and then turns off both select-all flags.
        CampaignDescription = String.Empty
        CampaignName = String.Empty
        CampaignID = Nothing
        CampaignStartDate = Nothing
        SelectedStateAgency = Nothing
        AllLocalAgencies = False
        AllClinics = False
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        'Navigate back
        PageIsDirty = False
        ' PageIsDirty is cleared before the navigate-back event is published, which carries no
        ' payload.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

#End Region

End Class
