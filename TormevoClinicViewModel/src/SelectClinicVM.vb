' Lets the user pick a work location from a three-level hierarchy (state agency, then local
' agency, then clinic) and one access mode to work in. The user's locations and special-access ID
' lists are loaded into shared fields by GetAllWorkLocationsForUser. Setting SelectedStateAgency
' filters the local agencies and selects the first one, which in turn filters the clinics and
' selects the first clinic, so each level drives the next. The three mode flags turn each other
' off, and the Has*LevelAccess flags clear their mode when access is lost. Each constructor
' prepares the page differently, and the OK or Generic1 command validates, optionally saves a
' default, updates the user's work location, publishes events and navigates.
#Region " Imports "

Imports Tormevo.Utilities.Messaging
Imports Tormevo.Utilities.Logging
Imports Tormevo.Utilities.Services
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Utilities.Events
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Interfaces
Imports System.Collections.Generic

Imports Tormevo.Framework.Utilities
Imports Tormevo.Model

Imports Tormevo.ProxyService
Imports System.Linq

#End Region

#Region "SelectClinicVM"

''' <summary>
''' ViewModel for the SelectClinic/ChangeLocation page.
''' </summary>
''' <remarks></remarks>
Public Class SelectClinicVM : Inherits ViewModelBase

    ''' <summary>
    ''' Set only by the constructors; the page exposes it read-only.
    ''' </summary>
    Private m_ScreenHeader As String

    ''' <summary>
    ''' Gets the screen header.
    ''' </summary>
    Public ReadOnly Property ScreenHeader() As String
        Get
            Return m_ScreenHeader
        End Get
    End Property

#Region "Properties / Variables "
    ''' <summary>
    ''' False only while the selected level and item match the user's saved default. The level-mode
    ''' setters and the CheckDefault* methods recompute it.
    ''' </summary>
    Private m_IsDefaultLocationNotSetOrChanged As Boolean

    ''' <summary>
    ''' Gets or sets the default location was edited.
    ''' </summary>
    ''' <value>
    ''' 	True if default location is not set or changed otherwise False.
    ''' </value>
    ''' <returns>
    ''' Boolean indicating if default location is not set or changed
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Property IsDefaultLocationNotSetOrChanged() As Boolean
        Get
            Return m_IsDefaultLocationNotSetOrChanged
        End Get
        Set(ByVal value As Boolean)
            m_IsDefaultLocationNotSetOrChanged = value
            ' Raised so bound controls tied to the default-location state refresh right away.
            RaisePropertyChanged("IsDefaultLocationNotSetOrChanged")

        End Set
    End Property

    ''' <summary>
    ''' Holds the subset of the shared lists that belongs to the current parent selection. The
    ''' selection setters rebuild it, and it is cleared to Nothing when the parent is cleared.
    ''' </summary>
    Private m_LocalAgencies As List(Of LocalAgencyLocation)
    Private m_Clinics As List(Of ClinicLocation)

    ''' <summary>
    ''' Gets all state agencies the user has access to.
    ''' </summary>
    Public ReadOnly Property StateAgencies() As List(Of StateAgencyVM)
        Get
            ' All three shared lists are filled in the same call, so testing only the state agency
            ' list is enough to know whether the load has happened.
            If m_AllStateAgenciesForUser Is Nothing Then GetAllWorkLocationsForUser()
            Return m_AllStateAgenciesForUser
        End Get
    End Property

    ''' <summary>
    ''' Gets the local agencies of the selected state agency.
    ''' </summary>
    Public ReadOnly Property LocalAgencies() As List(Of LocalAgencyLocation)
        Get
            Return m_LocalAgencies
        End Get
    End Property

    ''' <summary>
    ''' Gets the clinics of the selected local agency.
    ''' </summary>
    Public ReadOnly Property Clinics() As List(Of ClinicLocation)
        Get
            ' Online, this returns every clinic of the local agency. Offline, it keeps only
            ' clinics that IsOfflineClinic reports as checked out, so the list can shrink to empty
            ' even when the agency has clinics.
            If DisconnectedParameters.Online Then
                Return m_Clinics
            Else
                Return GetOfflineClinics()
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter cascades: a non-Nothing value rebuilds LocalAgencies and selects its first entry,
    ''' which in turn rebuilds Clinics. Nothing clears every level below it.
    ''' </summary>
    Private m_SelectedStateAgency As StateAgencyVM
    ''' <summary>
    ''' Get or sets the selected state agency
    ''' </summary>
    ''' <value>The selected state agency.</value>
    ''' <remarks>
    ''' </remarks>
    Public Property SelectedStateAgency() As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(ByVal value As StateAgencyVM)

            ' Stored before any other step, because CheckDefaultState and the cascaded setters
            ' read SelectedStateAgency and must see the new value.
            m_SelectedStateAgency = value

            If Not m_SelectedStateAgency Is Nothing Then

                ' Removes a stale "state agency required" error left by an earlier OK, then
                ' recomputes whether the error summary is still shown.
                ClearValidationErrors("SelectedStateAgency")
                CheckValidationSummaryVisibility()

                ' Local agencies are filtered on their StateAgencyID. For example, state agency 3
                ' keeps only local agencies whose StateAgencyID is 3, and the result is wrapped as
                ' LocalAgencyLocation items.
                Dim StateAgencyID As Integer = m_SelectedStateAgency.StateAgency.ID

                ' Load all the LocalAgencies for the selected StateAgency
                ' and select the first item if there are any Local agencies.
                m_LocalAgencies = ConvertToLocalAgencyLocation((From _LocalAgency In m_AllLocalAgenciesForUser Where _LocalAgency.LocalAgency.StateAgencyID = StateAgencyID).Distinct().ToList())
                ' Setting this to False also clears IsStateAgencyLevelAccessSelected through its
                ' setter, so state agency mode cannot stay on for an agency without special
                ' access.
                HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(m_SelectedStateAgency.StateAgency.ID)
                ' May turn on a mode by itself when the user's special access is all of one kind;
                ' see SetLocationAccessLevel.
                SetLocationAccessLevel()
                CheckDefaultState()

                ' Goes through the property, so the local agency setter runs and loads clinics. On
                ' an empty list FirstOrDefault yields Nothing, which takes the clearing branch of
                ' that setter.
                SelectedLocalAgency = m_LocalAgencies.FirstOrDefault
                ' With IsManual False, the check below always passes, so a state agency with
                ' special access turns state agency mode on. Because this runs after the local
                ' agency cascade, it overrides any mode the cascade picked.
                IsManual = False
                If Not IsManual Then
                    If HasStateAgencyLevelAccess Then IsStateAgencyLevelAccessSelected = True
                End If
            Else

                ' The fields are cleared directly instead of through the setters, which skips
                ' their cascades; the notifications are raised by hand afterwards.
                m_LocalAgencies = Nothing
                m_SelectedLocalAgency = Nothing

                m_Clinics = Nothing
                m_SelectedClinic = Nothing
                ' Each of these setters also turns off its matching mode flag, so no mode survives
                ' without a selected state agency.
                HasStateAgencyLevelAccess = False
                HasLocalAgencyLevelAccess = False
                HasClinicLevelAccess = False

                ' ControlWidth and ShowDisconnectedExpander are computed from the clinic list, so
                ' they must be re-raised whenever Clinics changes.
                RaisePropertyChanged("Clinics", "CheckedInOutClinics", "ControlWidth", "ShowDisconnectedExpander")
                RaisePropertyChanged("SelectedClinic")
            End If
            ' Raised in both branches so the combo boxes show the new state agency and its local
            ' agency list.
            RaisePropertyChanged("SelectedStateAgency", "SelectedLocalAgency", "LocalAgencies")
        End Set
    End Property

    ''' <summary>
    ''' The setter cascades like SelectedStateAgency: a value rebuilds Clinics and picks a clinic,
    ''' while Nothing clears the clinic level.
    ''' </summary>
    Private m_SelectedLocalAgency As LocalAgencyLocation
    ''' <summary>
    ''' Gets or sets the selected LocalAgency.
    ''' </summary>
    ''' <value>The selected Local Agency.</value>
    ''' <remarks>
    ''' </remarks>
    Public Property SelectedLocalAgency() As LocalAgencyLocation
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal value As LocalAgencyLocation)


            m_SelectedLocalAgency = value
            If Not m_SelectedLocalAgency Is Nothing Then

                ClearValidationErrors("SelectedLocalAgency")
                CheckValidationSummaryVisibility()

                ' Clinics are matched on Clinic.LocalAgencyID; for local agency 8 only clinics
                ' whose LocalAgencyID is 8 are kept.
                Dim LocalAgencyID As Integer = m_SelectedLocalAgency.LocalAgency.ID


                m_Clinics = ConvertToClinicLocation((From _Clinic In m_AllClinicsForUser Where _Clinic.Clinic.LocalAgencyID = LocalAgencyID).Distinct().ToList())

                ' As at the state level, losing special access here also clears local agency mode
                ' through the setter.
                HasLocalAgencyLevelAccess = m_SpecialAccessLocalAgencyIDsForUser.Contains(m_SelectedLocalAgency.LocalAgency.ID)
                SetLocationAccessLevel()
                CheckDefaultAgency()
                ' Online, the first clinic of the full list is picked. Offline, only checked-out
                ' clinics can be used, so the first clinic from GetOfflineClinics is chosen; this
                ' may be Nothing if none of them are checked out.
                If DisconnectedParameters.Online Then
                    If Not m_Clinics Is Nothing AndAlso m_Clinics.Count > 0 Then
                        SelectedClinic = m_Clinics.FirstOrDefault
                    Else
                        SelectedClinic = Nothing
                    End If
                Else

                    If Not m_Clinics Is Nothing AndAlso m_Clinics.Count > 0 Then
                        SelectedClinic = GetOfflineClinics().FirstOrDefault
                    Else
                        SelectedClinic = Nothing
                    End If
                End If
                ' Makes the cascade auto-select local agency mode when the user has special access
                ' to this local agency.
                IsManual = False
                If Not IsManual Then
                    If HasLocalAgencyLevelAccess Then IsLocalAgencyLevelAccessSelected = True
                End If
            Else
                ' Clearing the clinic level also clears its access flags, which turn off clinic
                ' mode and local agency mode.
                m_Clinics = Nothing
                m_SelectedClinic = Nothing
                HasClinicLevelAccess = False
                HasLocalAgencyLevelAccess = False

            End If
            ' Clinic-related computed properties are raised together because any of them may
            ' change with the new clinic list.
            RaisePropertyChanged("SelectedLocalAgency", "SelectedClinic", "Clinics", "CheckedInOutClinics", "ControlWidth", "ShowDisconnectedExpander")
        End Set
    End Property

    Private m_SelectedClinic As ClinicLocation
    ''' <summary>
    ''' Gets or sets the selected clinic.
    ''' </summary>
    ''' <value>The selected clinic.</value>
    ''' <remarks>
    ''' </remarks>
    Public Property SelectedClinic() As ClinicLocation
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal value As ClinicLocation)

            ' Stored first because SetLocationAccessLevel, CheckDefaultClinic and the checked-out
            ' test below read SelectedClinic.
            m_SelectedClinic = value

            If Not m_SelectedClinic Is Nothing Then
                ClearValidationErrors("SelectedClinic")
                CheckValidationSummaryVisibility()
                ' A clinic outside the special-access list gets HasClinicLevelAccess False, which
                ' also turns clinic mode off.
                HasClinicLevelAccess = m_SpecialAccessClinicIDsForUser.Contains(m_SelectedClinic.Clinic.ID)
                SetLocationAccessLevel()
                CheckDefaultClinic()
                ' When online, a clinic that is checked out for disconnected use can only be
                ' viewed read-only, so the user is told with an informational message box.
                If DisconnectedParameters.Online Then
                    If SelectedClinic.IsCheckedOut Then
                        ShowMessageBox(StringTable.Clinic.InformationalMessages.OfflineClinicCheckReadOnlyMode, _
                                       "Disconnected Clinic", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    End If
                End If
                ' IsManual starts True, so a clinic set before any agency cascade has run does not
                ' auto-select clinic mode. Once a cascade has set it False, every later clinic
                ' selection with access turns clinic mode on.
                If Not IsManual Then
                    If HasClinicLevelAccess Then IsClinicLevelAccessSelected = True
                End If
            Else
                ' Nothing clears clinic access, and the setter then turns clinic mode off.
                HasClinicLevelAccess = False
            End If
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property

    ''' <summary>
    ''' Read only by SaveDefaultLocation; when False, OK and Generic1 leave the stored default
    ''' untouched. No change notification is raised.
    ''' </summary>
    Private m_UpdateDefaultLocation As Boolean

    ''' <summary>
    ''' Gets or sets a value indicating whether [update default location].
    ''' </summary>
    ''' <value><c>true</c> if [update default location]; otherwise, <c>false</c>.</value>
    Public Property UpdateDefaultLocation() As Boolean
        Get
            Return m_UpdateDefaultLocation
        End Get
        Set(ByVal value As Boolean)
            m_UpdateDefaultLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Fixed by the constructor that was used: OK is shown for a plain location change, and
    ''' Generic1 is shown when a target page requires a location.
    ''' </summary>
    Private m_IsOKVisible As Boolean
    ''' <summary>
    ''' Gets If OK button is visible or not
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsOKVisible() As Boolean
        Get
            Return m_IsOKVisible
        End Get
    End Property
    Private m_IsCancelVisible As Boolean
    ''' <summary>
    ''' Gets If cancel button is visible or not
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsCancelVisible() As Boolean
        Get
            Return m_IsCancelVisible
        End Get
    End Property
    Private m_IsGeneric1Visible As Boolean
    ''' <summary>
    ''' Gets If generic1 button is visible or not
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsGeneric1Visible() As Boolean
        Get
            Return m_IsGeneric1Visible
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Shared by every instance. Each call to GetAllWorkLocationsForUser replaces these lists, so a
    ''' new page also refreshes the lists seen by any older instance.
    ''' </summary>
    Private Shared m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private Shared m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private Shared m_AllClinicsForUser As List(Of ClinicVM)

    ''' <summary>
    ''' IDs of the places where the user holds special access at that level. They decide the
    ''' Has*LevelAccess flags, the default context and the auto-selection counts in
    ''' SetLocationAccessLevel.
    ''' </summary>
    Private Shared m_SpecialAccessStateAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessLocalAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessClinicIDsForUser As List(Of Integer)

    ''' <summary>
    ''' Gets all local agencies the user has access to.
    ''' </summary>
    Public ReadOnly Property AllLocalAgenciesForUser() As List(Of LocalAgencyVM)
        Get
            ' Uses the same lazy load as StateAgencies, since all three lists are filled together.
            If m_AllStateAgenciesForUser Is Nothing Then GetAllWorkLocationsForUser()
            Return m_AllLocalAgenciesForUser
        End Get
    End Property

    ''' <summary>
    ''' Gets all clinics the user has access to.
    ''' </summary>
    Public ReadOnly Property AllClinicsForUser() As List(Of ClinicVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then GetAllWorkLocationsForUser()
            Return m_AllClinicsForUser
        End Get
    End Property

    ''' <summary>
    ''' Built only by the NavPage constructor; otherwise it stays Nothing.
    ''' </summary>
    Private m_SelectLocationPromptMessage As String

    ''' <summary>
    ''' gets select location prompt message
    ''' </summary>
    ''' <value>The select location prompt message.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectLocationPromptMessage() As String
        Get
            Return m_SelectLocationPromptMessage
        End Get
    End Property

    ''' <summary>
    ''' True only for the NavPage constructor, where the page must explain which mode the target
    ''' function needs.
    ''' </summary>
    Private m_ShowSelectLocationPromptMessage As Boolean


    ''' <summary>
    ''' gets show select location prompt message
    ''' </summary>
    ''' <value>The show select location prompt message.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowSelectLocationPromptMessage() As Boolean
        Get
            Return m_ShowSelectLocationPromptMessage
        End Get
    End Property
#Region "Properties / Variables "
    ''' <summary>
    ''' The three mode flags are mutually exclusive. Setting one True clears the other two through
    ''' their setters, and those setters do no further work when given False, so there is no loop.
    ''' Leaving the default level marks the default as changed, and CheckDefaultState can set it
    ''' back when the state agency matches the default.
    ''' </summary>
    Private m_IsStateAgencyLevelAccessSelected As Boolean
    Public Property IsStateAgencyLevelAccessSelected() As Boolean
        Get
            Return m_IsStateAgencyLevelAccessSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsStateAgencyLevelAccessSelected = value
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
    ''' <summary>
    ''' Works like the state agency mode flag, but compares against a local agency default and calls
    ''' CheckDefaultAgency.
    ''' </summary>
    Private m_IsLocalAgencyLevelAccessSelected As Boolean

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
                If m_DefaultLocationContext <> LocationContext.LocalAgency Then
                    IsDefaultLocationNotSetOrChanged = True
                End If
                CheckDefaultAgency()
            End If
            RaisePropertyChanged("IsLocalAgencyLevelAccessSelected")
        End Set
    End Property

    ''' <summary>
    ''' Works like the other mode flags for the clinic level, ending with CheckDefaultClinic, which
    ''' tolerates no selected clinic.
    ''' </summary>
    Private m_IsClinicLevelAccessSelected As Boolean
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
                If m_DefaultLocationContext <> LocationContext.Clinic Then
                    IsDefaultLocationNotSetOrChanged = True
                End If
                CheckDefaultClinic()
            End If
            RaisePropertyChanged("IsClinicLevelAccessSelected")
        End Set
    End Property
    ''' <summary>
    ''' Each flag is recomputed from the special-access lists whenever its level's selection
    ''' changes. A False value also forces the matching mode flag off.
    ''' </summary>
    Private m_HasClinicLevelAccess As Boolean
    Private m_HasStateAgencyLevelAccess As Boolean
    Private m_HasLocalAgencyLevelAccess As Boolean

    Public Property HasStateAgencyLevelAccess() As Boolean
        Get
            Return m_HasStateAgencyLevelAccess
        End Get
        Set(ByVal value As Boolean)
            m_HasStateAgencyLevelAccess = value
            If Not value Then IsStateAgencyLevelAccessSelected = False
            RaisePropertyChanged("HasStateAgencyLevelAccess")
        End Set
    End Property

    Public Property HasLocalAgencyLevelAccess() As Boolean
        Get
            Return m_HasLocalAgencyLevelAccess
        End Get
        Set(ByVal value As Boolean)
            m_HasLocalAgencyLevelAccess = value
            If Not value Then IsLocalAgencyLevelAccessSelected = False
            RaisePropertyChanged("HasLocalAgencyLevelAccess")
        End Set
    End Property

    Public Property HasClinicLevelAccess() As Boolean
        Get
            Return m_HasClinicLevelAccess
        End Get
        Set(ByVal value As Boolean)
            m_HasClinicLevelAccess = value
            If Not value Then IsClinicLevelAccessSelected = False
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

    ''' <summary>
    ''' Always False: the setter ignores the value and keeps the page editable, still raising the
    ''' notification so bindings re-read it.
    ''' </summary>
    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    ''' <summary>
    ''' Gets the checked out clinics when online; otherwise Nothing.
    ''' </summary>
    Public ReadOnly Property CheckedInOutClinics() As List(Of ClinicLocation)
        Get
            ' Online, this is the checked-out subset of the current clinics, because
            ' IsOfflineClinic returns IsCheckedOut while online. Offline, it is Nothing, which
            ' keeps the expander hidden.
            If DisconnectedParameters.Online Then
                Return GetOfflineClinics()
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property CheckedInOutClinicsHeader() As String
        Get
            ' The header text flips with connectivity even though offline the list itself is
            ' Nothing.
            If DisconnectedParameters.Online Then Return "Checked Out Clinics" Else Return "Online Clinics"
        End Get
    End Property

    Public ReadOnly Property ShowDisconnectedExpander() As Boolean
        Get
            ' True only when there is at least one checked-out clinic in the current local
            ' agency's list, which can only happen online.
            If CheckedInOutClinics IsNot Nothing AndAlso CheckedInOutClinics.Count > 0 Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property ControlWidth() As String
        Get
            ' Returned as a string for binding. The control widens from 225 to 400 when the
            ' disconnected expander is shown.
            If ShowDisconnectedExpander Then Return "400" Else Return "225"
        End Get
    End Property

    ''' <summary>
    ''' The level at which the user's saved default lives. SetInitialDefaultLocationContext and
    ''' SaveDefaultLocation set it, and the mode setters and CheckDefault* methods compare against
    ''' it.
    ''' </summary>
    Private m_DefaultLocationContext As LocationContext

    Public Property DefaultLocationContext() As LocationContext
        Get
            Return m_DefaultLocationContext
        End Get
        Set(ByVal value As LocationContext)
            m_DefaultLocationContext = value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so the last NavPage passed to a constructor is the one CheckForSingleLocation and
    ''' OnLocationUpdated read, even from another instance.
    ''' </summary>
    Private Shared m_NavigateToPageOnRequiredLocationUpdate As NavPage

    Public Shared Property NavigateToPageOnRequiredLocationUpdate() As NavPage
        Get
            Return m_NavigateToPageOnRequiredLocationUpdate
        End Get
        Set(ByVal value As NavPage)
            m_NavigateToPageOnRequiredLocationUpdate = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as the ViewModel of the navigation payload when OnLocationUpdated navigates to the
    ''' target page.
    ''' </summary>
    Private m_NavigateToPageWithViewModelOnRequiredLocationUpdate As ViewModelBase
    ''' <summary>
    ''' If the User is coming from a family-specific Nav page, this family is passed here so that the user may be navigated back to the same
    ''' page with the same family after a location change.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_NavigateToFamilyWithIndividualOnRequiredLocationUpdate As Individual
    ''' <summary>
    ''' Used by OnLocationUpdated only when no individual was passed; the individual takes
    ''' precedence over the family.
    ''' </summary>
    Private m_NavigateToFamilyOnRequiredLocationUpdate As Family

    ''' <summary>
    ''' When False, OnLocationUpdated skips reinitializing navigation and publishing the family or
    ''' individual before navigating.
    ''' </summary>
    Private m_PublishIndividual As Boolean = True

    ''' <summary>
    ''' Starts True, which blocks the clinic setter's auto-select until a cascade from an agency
    ''' selection sets it False.
    ''' </summary>
    Private m_IsManual As Boolean = True

    Public Property IsManual() As Boolean
        Get
            Return m_IsManual
        End Get
        Set(ByVal value As Boolean)
            m_IsManual = value
        End Set
    End Property

    ''' <summary>
    ''' If Individual is required for the Selected Location this variable will be true, else, false
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property RequiresIndividual As Boolean = True
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Constructor to initialize the page and the data.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Sub New()
        ' The parameterless page shows only OK, and it preselects the user's saved default
        ' location through Initialize.
        MyBase.PageTitle = "Change Location"
        m_ScreenHeader = "Change Location"
        m_IsOKVisible = True
        m_IsGeneric1Visible = False
        m_IsCancelVisible = False

        Initialize()
    End Sub
    ''' <summary>
    ''' Title, header and buttons are set only for "SwitchClinic" (exact case) or, after trimming
    ''' and lower-casing, "fromadminchangelocation". For example, " FromAdminChangeLocation "
    ''' matches, but "switchclinic" does not, which leaves the title, header and buttons unset and
    ''' all buttons hidden.
    ''' </summary>
    Sub New(NavigationLink As String)
        If NavigationLink = "SwitchClinic" OrElse NavigationLink.Trim().ToLower() = "fromadminchangelocation" Then
            MyBase.PageTitle = "Change Location"
            m_ScreenHeader = "Change Location"
            m_IsOKVisible = True
            m_IsGeneric1Visible = False
            m_IsCancelVisible = True
        End If
        ' Restores the user's current work location rather than the saved default.
        InitializeSwitchClinic()
    End Sub


    Sub New(ByVal NavPage As NavPage,
            Optional ByVal ViewModel As ViewModelBase = Nothing,
            Optional ByVal Family As Family = Nothing,
            Optional ByVal Individual As Individual = Nothing)

        ' Remembers the page, view model, family and individual to return to once a valid location
        ' is chosen; OnLocationUpdated uses them.
        m_NavigateToPageOnRequiredLocationUpdate = NavPage
        m_NavigateToPageWithViewModelOnRequiredLocationUpdate = ViewModel

        m_NavigateToFamilyWithIndividualOnRequiredLocationUpdate = Individual
        m_NavigateToFamilyOnRequiredLocationUpdate = Family

        ' RequiresIndividual is read and then reset to True, so a False value set by a caller
        ' affects only the next page constructed.
        m_PublishIndividual = SelectClinicVM.RequiresIndividual

        SelectClinicVM.RequiresIndividual = True

        MyBase.PageTitle = "Change Location"
        m_ScreenHeader = "Change Location"
        ' OK is hidden and Generic1, bound to OnLocationUpdated, is shown, so confirming goes to
        ' the target page instead of the Dashboard.
        m_IsOKVisible = False
        m_IsGeneric1Visible = True
        m_IsCancelVisible = True

        m_ShowSelectLocationPromptMessage = True
        Dim LocationType As String
        ' The prompt names the mode from the target's LocationType.Name. "LocalAgency" allows
        ' local agency or clinic mode, "StateAgency" allows state or agency mode, and any other
        ' name asks for clinic mode. For example, a StateAgency target with link text "Reports"
        ' yields "Please select State or Agency work location mode to perform function 'Reports' .
        ' ".
        If m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name = "LocalAgency" Then
            LocationType = "LocalAgency work location mode or Clinic work location mode"
        ElseIf m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name = "StateAgency" Then
            LocationType = "State or Agency work location mode"
        Else
            LocationType = "Clinic work location mode"

        End If
        m_SelectLocationPromptMessage = String.Format("Please select {0} to perform function '{1}' . ", LocationType, m_NavigateToPageOnRequiredLocationUpdate.LinkText)

        ' Must run after the current location is restored, because CheckForSingleLocation tests
        ' the already-selected agencies and may call OnLocationUpdated, which navigates away at
        ' once.
        InitializeSwitchClinic()
        ' Select Location only if the WorkLocations mode data:
        CheckForSingleLocation()
    End Sub

#End Region

    ''' <summary>
    ''' The order matters. The special-access lists must be loaded before
    ''' SetInitialDefaultLocationContext reads them, and the context must be known before
    ''' SelectDefaultLocation picks a location. SetLocationAccessLevel runs last so it sees the
    ''' final selection.
    ''' </summary>
    Private Sub Initialize()
        HelpLink = Help.Change_Location

        GetAllWorkLocationsForUser()
        SetInitialDefaultLocationContext()
        SelectDefaultLocation()
        SetLocationAccessLevel()
    End Sub

    ''' <summary>
    ''' to initialize the SwitchClinic page.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub InitializeSwitchClinic()
        ' Rebuilds the page from AppUser's current selections. Fields are assigned directly so the
        ' property cascades do not replace the current local agency or clinic with the first entry
        ' of each list.
        HelpLink = Help.Change_Location
        GetAllWorkLocationsForUser()
        SetInitialDefaultLocationContext()
        ' Starts as changed; the CheckDefault* calls below reset it when the current location
        ' matches the default.
        IsDefaultLocationNotSetOrChanged = True

        If Not AppUser.SelectedStateAgency Is Nothing AndAlso m_AllStateAgenciesForUser.Count > 0 Then
            ' Uses SingleOrDefault, so a missing ID yields Nothing and skips this level, while two
            ' entries with the same ID would make LINQ throw.
            Dim _SA = (From _C In m_AllStateAgenciesForUser Where _C.ID = AppUser.SelectedStateAgency.ID).SingleOrDefault()
            If Not _SA Is Nothing Then
                Dim _StateAgency As StateAgency = _SA.StateAgency
                m_SelectedStateAgency = New StateAgencyVM(_StateAgency)
                HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(Me.m_SelectedStateAgency.ID)
                ' The mode field is set directly, skipping the setter's side effects. It is set
                ' only when the user has special access here and the current context is also state
                ' agency.
                If HasStateAgencyLevelAccess AndAlso AppUser.LocationContext = LocationContext.StateAgency Then
                    m_IsStateAgencyLevelAccessSelected = True
                End If
                CheckDefaultState()
                ' Only the local agency list is loaded; the current local agency is restored from
                ' AppUser in the next block, not picked as the first entry.
                m_LocalAgencies = ConvertToLocalAgencyLocation((From _LocalAgency In m_AllLocalAgenciesForUser Where _LocalAgency.LocalAgency.StateAgencyID = _StateAgency.ID).Distinct().ToList())
            End If
        End If

        If Not AppUser.SelectedLocalAgency Is Nothing AndAlso m_AllLocalAgenciesForUser.Count > 0 Then
            Dim _LA = (From _C In m_AllLocalAgenciesForUser Where _C.ID = AppUser.SelectedLocalAgency.ID).SingleOrDefault()

            If Not _LA Is Nothing Then
                Dim _LocalAgency As LocalAgency = _LA.LocalAgency
                m_SelectedLocalAgency = New LocalAgencyLocation(New LocalAgencyVM(_LocalAgency))
                ' Same pattern as the state level: access from the special-access list, mode only
                ' when the current context is local agency, then a default comparison and the
                ' clinic list.
                HasLocalAgencyLevelAccess = m_SpecialAccessLocalAgencyIDsForUser.Contains(m_SelectedLocalAgency.ID)
                If HasLocalAgencyLevelAccess AndAlso AppUser.LocationContext = LocationContext.LocalAgency Then
                    m_IsLocalAgencyLevelAccessSelected = True
                End If
                CheckDefaultAgency()
                m_Clinics = ConvertToClinicLocation((From _Clinic In m_AllClinicsForUser Where _Clinic.Clinic.LocalAgencyID = _LocalAgency.ID).Distinct().ToList())
            End If
        End If

        If Not AppUser.SelectedClinicLocation Is Nothing AndAlso m_AllClinicsForUser.Count > 0 Then
            Dim _CL = (From _C In m_AllClinicsForUser Where _C.ID = AppUser.SelectedClinicLocation.ID).SingleOrDefault()

            If Not _CL Is Nothing Then
                Dim _ImpliedClinic As Tormevo.Model.Clinic = _CL.Clinic
                m_SelectedClinic = New ClinicLocation(New ClinicVM(_ImpliedClinic))
                ' The clinic list was already filled by the local agency block, so only the
                ' selected clinic, its access and its mode are restored here.
                HasClinicLevelAccess = m_SpecialAccessClinicIDsForUser.Contains(m_SelectedClinic.ID)
                If HasClinicLevelAccess AndAlso AppUser.LocationContext = LocationContext.Clinic Then
                    m_IsClinicLevelAccessSelected = True
                End If
                CheckDefaultClinic()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Gets all work locations that this user has access to.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub GetAllWorkLocationsForUser()

        Dim _Clinics As New List(Of Tormevo.Model.Clinic)
        Dim _LocalAgencies As New List(Of LocalAgency)
        Dim _StateAgencies As New List(Of StateAgency)


        m_SpecialAccessStateAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessLocalAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessClinicIDsForUser = New List(Of Integer)

        ' The tuple holds clinics, local agencies and state agencies in Item1 to Item3, and the
        ' special-access ID lists for clinic, local agency and state agency in Item4 to Item6.
        Dim _tuple = AppUser.GetLoggedInUserLocations(AppUser.LoggedInUser.ID, True)
        m_SpecialAccessStateAgencyIDsForUser = _tuple.Item6
        m_SpecialAccessLocalAgencyIDsForUser = _tuple.Item5
        m_SpecialAccessClinicIDsForUser = _tuple.Item4

        ' Also hands the state-agency access IDs and the three location lists to the logged-in
        ' user object, so it holds the same data this page loaded.
        AppUser.LoggedInUser.AssignSpecialAccessStateAgencyIDsList(m_SpecialAccessStateAgencyIDsForUser)

        ' Wrapped as view models so the selection setters can filter them by parent ID.
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(_tuple.Item3)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(_tuple.Item2)
        m_AllClinicsForUser = ConvertToClinicVM(_tuple.Item1)

        AppUser.LoggedInUser.AssignLocationNamesList(_tuple.Item1, _tuple.Item2, _tuple.Item3)

    End Sub

    ''' <summary>
    ''' This method is only used to select single workLocation while Navigating to SelectClinicVM from AlocationSpecificNavPage and
    ''' UselocationMode is set as False.
    '''                                           
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckForSingleLocation()
        ' Only LocalAgency and Clinic targets are handled; any other target name leaves the
        ' selection for the user to make.
        Dim LocalAgencyID As Integer


        Select Case m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name
            ' Auto-completes only when the user has exactly one local agency overall and it
            ' belongs to the already-selected state agency. OnLocationUpdated then validates and,
            ' if that passes, navigates at once.
            Case LocationContext.LocalAgency.ToString()
                ' check If any single LocalAgency exist, Then select that local agency.
                If m_AllLocalAgenciesForUser.Count = 1 Then
                    If m_AllLocalAgenciesForUser.Item(0).LocalAgency.StateAgencyID = m_SelectedStateAgency.ID Then
                        m_SelectedLocalAgency = New LocalAgencyLocation(m_AllLocalAgenciesForUser.FirstOrDefault())
                        OnLocationUpdated(Nothing)
                    End If
                End If
            Case LocationContext.Clinic.ToString()

                ' With no local agency selected, this needs exactly one local agency and one
                ' clinic, chained to the selected state agency. With a local agency already
                ' selected and no clinic, one clinic of that agency is enough. Only fields are
                ' set, so no mode is turned on here, and OnLocationUpdated navigates only if its
                ' own mode checks pass.
                If m_SelectedLocalAgency Is Nothing AndAlso m_AllLocalAgenciesForUser.Count = 1 AndAlso
                   m_AllClinicsForUser.Count = 1 Then
                    If m_AllLocalAgenciesForUser.Item(0).LocalAgency.StateAgencyID = m_SelectedStateAgency.ID AndAlso
                        m_AllClinicsForUser.Item(0).Clinic.LocalAgencyID = m_AllLocalAgenciesForUser.Item(0).ID Then
                        m_SelectedLocalAgency = New LocalAgencyLocation(m_AllLocalAgenciesForUser.FirstOrDefault())
                        m_SelectedClinic = New ClinicLocation(m_AllClinicsForUser.FirstOrDefault())
                        OnLocationUpdated(Nothing)
                    End If
                ElseIf (Not m_SelectedLocalAgency Is Nothing) AndAlso m_SelectedClinic Is Nothing AndAlso m_AllClinicsForUser.Count = 1 Then
                    If m_AllClinicsForUser.Item(0).Clinic.LocalAgencyID = m_SelectedLocalAgency.ID Then
                        m_SelectedClinic = New ClinicLocation(m_AllClinicsForUser.FirstOrDefault())
                        OnLocationUpdated(Nothing)
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Converts to state agency view model.
    ''' </summary>
    ''' <param name="StateAgencies">The state agencies.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Function ConvertToStateAgencyVM(ByVal StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        ' Wraps each model in a new view model in input order; an empty input yields an empty
        ' list.
        Dim ListOfStateAgencyVM As List(Of StateAgencyVM) = New List(Of StateAgencyVM)
        Dim objStateAgencyVM As StateAgencyVM
        For Each StateAgency As StateAgency In StateAgencies
            objStateAgencyVM = New StateAgencyVM(StateAgency)
            ListOfStateAgencyVM.Add(objStateAgencyVM)
        Next
        Return ListOfStateAgencyVM
    End Function

    ''' <summary>
    ''' Converts to local agency view model.
    ''' </summary>
    ''' <param name="LocalAgencies">The local agencies.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Function ConvertToLocalAgencyVM(ByVal LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim ListOfLocalAgencies As List(Of LocalAgencyVM) = New List(Of LocalAgencyVM)
        Dim objLocalAgencyVM As LocalAgencyVM
        For Each LocalAgency As LocalAgency In LocalAgencies
            objLocalAgencyVM = New LocalAgencyVM(LocalAgency)
            ListOfLocalAgencies.Add(objLocalAgencyVM)
        Next
        Return ListOfLocalAgencies
    End Function

    ''' <summary>
    ''' Converts to clinic view model.
    ''' </summary>
    ''' <param name="Clinics">The clinics.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Function ConvertToClinicVM(ByVal Clinics As List(Of Tormevo.Model.Clinic)) As List(Of ClinicVM)
        Dim ListOfClinics As List(Of ClinicVM) = New List(Of ClinicVM)
        Dim objClinicVM As ClinicVM
        For Each Clinic As Tormevo.Model.Clinic In Clinics
            objClinicVM = New ClinicVM(Clinic)
            ListOfClinics.Add(objClinicVM)
        Next

        Return ListOfClinics
    End Function

    ''' <summary>
    ''' Wraps each view model as a location item for the clinic list; order is preserved and an
    ''' empty input gives an empty list.
    ''' </summary>
    Private Function ConvertToClinicLocation(ByVal Clinics As IList(Of ClinicVM)) As List(Of ClinicLocation)
        Dim ListOfClinics As List(Of ClinicLocation) = New List(Of ClinicLocation)

        For Each Clinic As ClinicVM In Clinics
            ListOfClinics.Add(New ClinicLocation(Clinic))
        Next

        Return ListOfClinics
    End Function
    ''' <summary>
    ''' The same wrapping for local agencies, used after filtering by state agency.
    ''' </summary>
    Private Function ConvertToLocalAgencyLocation(ByVal LocalAgencies As IList(Of LocalAgencyVM)) As List(Of LocalAgencyLocation)
        Dim ListOfLocalAgencies As List(Of LocalAgencyLocation) = New List(Of LocalAgencyLocation)

        For Each LocalAgency As LocalAgencyVM In LocalAgencies
            ListOfLocalAgencies.Add(New LocalAgencyLocation(LocalAgency))
        Next

        Return ListOfLocalAgencies
    End Function

    ''' <summary>
    ''' Picks the selection from the saved default. Each mode field is set before the matching
    ''' selection setter so the CheckDefault* call inside that setter sees the mode and can mark the
    ''' default as unchanged.
    ''' </summary>
    Public Sub SelectDefaultLocation()
        Select Case m_DefaultLocationContext
            Case LocationContext.StateAgency
                m_IsStateAgencyLevelAccessSelected = True
                Dim _StateAgency As StateAgencyVM = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = AppUser.LoggedInUser.DefaultStateAgency.ID).FirstOrDefault()
                ' The state agency setter cascades, so its first local agency and first clinic are
                ' selected too.
                SelectedStateAgency = _StateAgency
            Case LocationContext.LocalAgency
                Dim LA = AppUser.LoggedInUser.DefaultLocalAgency
                ' The state agency is set first so its cascade fills LocalAgencies. The default
                ' local agency then replaces the cascade's first pick, which reloads the clinics.
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = LA.StateAgencyID).FirstOrDefault()
                Dim _LocalAgency As LocalAgencyVM = (From _LA In m_AllLocalAgenciesForUser Where _LA.ID = LA.ID).FirstOrDefault()
                m_IsLocalAgencyLevelAccessSelected = True
                SelectedLocalAgency = New LocalAgencyLocation(_LocalAgency)
            Case LocationContext.Clinic
                ' Load the default clinic to select in the list
                Dim _Clinic As Tormevo.Model.Clinic = AppUser.LoggedInUser.DefaultClinic
                SelectedStateAgency = (From _SA In m_AllStateAgenciesForUser Where _SA.ID = _Clinic.LocalAgency.StateAgencyID).FirstOrDefault()
                Dim _LocalAgency As LocalAgencyVM = (From _LA In m_AllLocalAgenciesForUser Where _LA.ID = _Clinic.LocalAgencyID).FirstOrDefault()
                SelectedLocalAgency = New LocalAgencyLocation(_LocalAgency)
                ' The ClinicVM is built from the default clinic model itself instead of being
                ' looked up in the clinic list.
                Dim _ClinicVM = New ClinicVM With {.Clinic = _Clinic}
                m_IsClinicLevelAccessSelected = True
                SelectedClinic = New ClinicLocation(_ClinicVM)


            Case Else

                ' With no usable default context, the first state agency is selected and the page
                ' reports that no default is set.
                SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault()
                IsDefaultLocationNotSetOrChanged = True
        End Select
    End Sub
    ''' <summary>
    ''' Acts only when the default is at state level. The flag becomes False only when the selected
    ''' state agency has the default ID and state mode is on. For example, with default 7, selecting
    ''' 7 in state mode gives False, while selecting 9 gives True.
    ''' </summary>
    Public Sub CheckDefaultState()
        If m_DefaultLocationContext = LocationContext.StateAgency Then
            If SelectedStateAgency.ID = AppUser.LoggedInUser.DefaultStateAgency.ID _
            AndAlso IsStateAgencyLevelAccessSelected Then
                IsDefaultLocationNotSetOrChanged = False
            Else
                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works like CheckDefaultState at local agency level: matching ID plus local agency mode
    ''' clears the flag, and anything else sets it.
    ''' </summary>
    Public Sub CheckDefaultAgency()
        If m_DefaultLocationContext = LocationContext.LocalAgency Then
            If SelectedLocalAgency.ID = AppUser.LoggedInUser.DefaultLocalAgency.ID _
            AndAlso IsLocalAgencyLevelAccessSelected Then
                'Default is already set and changed was not made. So, button state 1
                IsDefaultLocationNotSetOrChanged = False
            Else 'there was a change so, button state 0

                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other checks, a missing clinic is handled and counts as changed from the default.
    ''' </summary>
    Public Sub CheckDefaultClinic()
        If m_DefaultLocationContext = LocationContext.Clinic Then
            If Not SelectedClinic Is Nothing AndAlso SelectedClinic.ID = AppUser.LoggedInUser.DefaultClinic.ID _
            AndAlso IsClinicLevelAccessSelected Then
                'Default is already set And changed was Not made. So, button state 1
                IsDefaultLocationNotSetOrChanged = False
            Else 'there was a change. so, button state 0

                IsDefaultLocationNotSetOrChanged = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Chooses the default level in priority state, local agency, clinic. A saved default counts
    ''' only if the user still holds special access to that ID. For example, a default state agency
    ''' 3 that is not in the access list is skipped in favour of a default clinic 12 that is.
    ''' </summary>
    Private Sub SetInitialDefaultLocationContext()

        If Not AppUser.LoggedInUser.DefaultStateAgency Is Nothing AndAlso
               m_SpecialAccessStateAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultStateAgency.ID) Then
            m_DefaultLocationContext = LocationContext.StateAgency
        ElseIf Not AppUser.LoggedInUser.DefaultLocalAgency Is Nothing AndAlso
               m_SpecialAccessLocalAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultLocalAgency.ID) Then
            m_DefaultLocationContext = LocationContext.LocalAgency
        ElseIf Not AppUser.LoggedInUser.DefaultClinic Is Nothing AndAlso
            m_SpecialAccessClinicIDsForUser.Contains(AppUser.LoggedInUser.DefaultClinic.ID) Then
            m_DefaultLocationContext = LocationContext.Clinic
        End If
        ' If no saved default qualified, the user's role assignments are searched in the same
        ' priority order. The first assignment carrying an ID becomes the new default on the user
        ' object, and First is reached only after Count shows a match exists.
        If IsNothing(m_DefaultLocationContext) OrElse m_DefaultLocationContext = LocationContext.None Then
            Dim _lsAdminRole = DataServicesFactory.GetSecurityDataservice().GetAllAppUserAppRoleClinicByAppUserID(AppUser.LoggedInUser.ID)
            If (From _A As AppUserAppRoleClinic In _lsAdminRole Where _A.StateAgencyID IsNot Nothing).Count() > 0 Then
                m_DefaultLocationContext = LocationContext.StateAgency
                Dim _DefaultStateAgency As StateAgency = StateAgency.GetStateAgencyByID((From _A As AppUserAppRoleClinic In _lsAdminRole Where _A.StateAgencyID IsNot Nothing).First().StateAgencyID.Value)
                AppUser.LoggedInUser.DefaultStateAgency = _DefaultStateAgency
                AppUser.LoggedInUser.DefaultStateAgencyID = _DefaultStateAgency.ID
            ElseIf (From _A As AppUserAppRoleClinic In _lsAdminRole Where _A.LocalAgencyID IsNot Nothing).Count() > 0 Then
                m_DefaultLocationContext = LocationContext.LocalAgency
                Dim _DefaultLocalAgency As LocalAgency = LocalAgency.GetLocalAgency((From _A As AppUserAppRoleClinic In _lsAdminRole Where _A.LocalAgencyID IsNot Nothing).First().LocalAgencyID.Value)
                AppUser.LoggedInUser.DefaultLocalAgency = _DefaultLocalAgency
                AppUser.LoggedInUser.DefaultLocalAgencyID = _DefaultLocalAgency.ID
            ElseIf (From _A As AppUserAppRoleClinic In _lsAdminRole Where _A.ClinicID IsNot Nothing).Count() > 0 Then
                m_DefaultLocationContext = LocationContext.Clinic
                Dim _DefaultClinic As Tormevo.Model.Clinic = Tormevo.Model.Clinic.GetClinic((From _A As AppUserAppRoleClinic In _lsAdminRole Where _A.ClinicID IsNot Nothing).First().ClinicID.Value)
                AppUser.LoggedInUser.DefaultClinic = _DefaultClinic
                AppUser.LoggedInUser.DefaultClinicID = _DefaultClinic.ID
            Else
                ' With no role assignment at any level, an error is attached to the state agency
                ' field and no default is set.
                AddValidationError("SelectedStateAgency", "User data has no permissions. Please check the permissions for this user.", MessageType.Erratum)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the error summary only while at least one validation error remains.
    ''' </summary>
    Private Sub CheckValidationSummaryVisibility()
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Auto-selects a mode only when the user has exactly one special-access ID, or all of them are
    ''' at a single level, and no mode is chosen yet. AndAlso binds tighter than OrElse here. For
    ''' example, 0 state, 0 local and 3 clinic IDs total 3, which equals the clinic count, so it
    ''' qualifies. One state ID plus two clinic IDs total 3 but match no single level, so nothing is
    ''' selected.
    ''' </summary>
    Private Sub SetLocationAccessLevel()
        Dim LocationsCount As Integer = m_SpecialAccessClinicIDsForUser.Count + m_SpecialAccessLocalAgencyIDsForUser.Count + m_SpecialAccessStateAgencyIDsForUser.Count

        If LocationsCount = 1 OrElse LocationsCount > 1 AndAlso
           (LocationsCount = m_SpecialAccessClinicIDsForUser.Count OrElse
            LocationsCount = m_SpecialAccessLocalAgencyIDsForUser.Count OrElse
            LocationsCount = m_SpecialAccessStateAgencyIDsForUser.Count) Then
            If Not IsLocalAgencyLevelAccessSelected AndAlso Not IsStateAgencyLevelAccessSelected _
                     AndAlso Not IsClinicLevelAccessSelected Then
                ' The first level with access wins, in the order state, local agency, clinic.
                If HasStateAgencyLevelAccess Then
                    IsStateAgencyLevelAccessSelected = True
                ElseIf HasLocalAgencyLevelAccess Then
                    IsLocalAgencyLevelAccessSelected = True
                ElseIf HasClinicLevelAccess Then
                    IsClinicLevelAccessSelected = True
                Else
                End If
            Else
            End If
        Else
        End If

    End Sub
    ''' <summary>
    ''' Maps the chosen mode to a LocationContext in priority order. With no mode chosen, the
    ''' variable keeps the enum's default value, and that value is still applied.
    ''' </summary>
    Private Sub SetAppUserLocationContext()

        Dim NewLocationContext As LocationContext
        If IsStateAgencyLevelAccessSelected Then
            NewLocationContext = LocationContext.StateAgency
        ElseIf IsLocalAgencyLevelAccessSelected Then
            NewLocationContext = LocationContext.LocalAgency
        ElseIf IsClinicLevelAccessSelected Then
            NewLocationContext = LocationContext.Clinic
        End If

        AppUser.LoggedInUser.SetAppUserLocationType(NewLocationContext)
        SetLocationName(NewLocationContext)

    End Sub

    ''' <summary>
    ''' Shared so it can run without a page. Both events carry no payload; subscribers react to the
    ''' event alone.
    ''' </summary>
    Public Shared Sub UpdateAppUserPermissions()

        ' This will send an event that will update all the Services
        EventAggregatorservice.EventService.GetEvent(Of NewLocationParticipantServicesEvent).Publish(Nothing)
        EventAggregatorservice.EventService.GetEvent(Of NewLocationVendorServicesEvent).Publish(Nothing)

    End Sub
    ''' <summary>
    ''' Clears every default field before setting one, so at most one level keeps a default ID. With
    ''' no mode selected, all three IDs are Nothing, the context stays None, and all three Nothing
    ''' values are sent.
    ''' </summary>
    Private Sub SaveDefaultLocation()
        Dim DefaultStateAgencyID As Integer?

        Dim DefaultLocalAgencyID As Integer?

        Dim DefaultClinicID As Integer?

        If UpdateDefaultLocation Then

            DefaultLocationContext = LocationContext.None
            AppUser.LoggedInUser.DefaultStateAgencyID = Nothing
            AppUser.LoggedInUser.DefaultLocalAgencyID = Nothing
            AppUser.LoggedInUser.DefaultClinicID = Nothing

            If IsStateAgencyLevelAccessSelected Then
                DefaultStateAgencyID = SelectedStateAgency.ID

                AppUser.LoggedInUser.DefaultStateAgencyID = DefaultStateAgencyID
                DefaultLocationContext = LocationContext.StateAgency
            ElseIf IsLocalAgencyLevelAccessSelected Then
                DefaultLocalAgencyID = SelectedLocalAgency.LocalAgency.ID

                AppUser.LoggedInUser.DefaultLocalAgencyID = DefaultLocalAgencyID
                DefaultLocationContext = LocationContext.LocalAgency

            ElseIf IsClinicLevelAccessSelected Then
                DefaultClinicID = SelectedClinic.Clinic.ID

                AppUser.LoggedInUser.DefaultClinicID = DefaultClinicID
                DefaultLocationContext = LocationContext.Clinic
            End If

            AppUser.LoggedInUser.AddOrUpdateUserDefaultLocation(DefaultStateAgencyID, DefaultLocalAgencyID, DefaultClinicID)

        End If

    End Sub
    ''' <summary>
    ''' Returns clinics not checked out. An empty list is returned as the same instance, and
    ''' otherwise FindAll builds a new list.
    ''' </summary>
    Private Function GetOnlineClinics() As List(Of ClinicLocation)
        If Not m_Clinics Is Nothing Then
            If m_Clinics.Count = 0 Then
                Return m_Clinics
            Else
                Return m_Clinics.FindAll((Function(x As ClinicLocation) Not x.IsCheckedOut))
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A lazily filled shared cache of checked-out clinic IDs. It is loaded once on first use, and
    ''' nothing in this file clears it.
    ''' </summary>
    Private Shared _OfflineClinicIDs As IList(Of Integer)

    Public Shared Function IsOfflineClinic(id As Integer) As Boolean

        If _OfflineClinicIDs Is Nothing Then
            _OfflineClinicIDs = New List(Of Integer)
            ' The service returns a comma-separated string. Empty pieces are skipped, so "4,,9,"
            ' gives 4 and 9. A non-numeric piece makes Integer.Parse throw.
            Dim sa = DataServicesFactory.GetCommonDataservice().GetAllCheckoutedClinicIDs()
            Dim Ids = sa.Split(","c)
            For Each X As String In Ids
                If String.IsNullOrEmpty(X) = False Then
                    _OfflineClinicIDs.Add(Integer.Parse(X))
                End If
            Next
        End If

        Return _OfflineClinicIDs.Contains(id)

    End Function

    Public Shared Function IsOfflineClinic(clinic As ClinicLocation) As Boolean

        ' Online, the clinic's own IsCheckedOut flag is used. Offline, the answer comes from the
        ' cached ID list.
        If DisconnectedParameters.Online = True Then Return clinic.IsCheckedOut
        Return IsOfflineClinic(clinic.ID)

    End Function

    ''' <summary>
    ''' Keeps the clinics that count as offline under IsOfflineClinic. An empty list is returned as
    ''' the same instance, and Nothing stays Nothing.
    ''' </summary>
    Private Function GetOfflineClinics() As List(Of ClinicLocation)
        If Not m_Clinics Is Nothing Then
            If m_Clinics.Count = 0 Then
                Return m_Clinics
            Else
                Return m_Clinics.FindAll( _
                    Function(x As ClinicLocation)
                        Return IsOfflineClinic(x)
                    End Function)
            End If
        Else
            Return Nothing
        End If
    End Function

#Region "Commands"

    ''' <summary>
    ''' Gets the OK button command.
    ''' </summary>
    ''' <value>The OK command.</value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property OKCommand() As ICommand
        Get
            ' Each read creates a new RelayCommand bound to OnOK; no command state is kept between
            ' reads.
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property

    ''' <summary>
    ''' Gets the cancel button command.
    ''' </summary>
    ''' <value>The cancel command.</value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    ''' <summary>
    ''' Gets the Generic 1 button command.
    ''' </summary>
    ''' <value>The Generic 1 command.</value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property BPGeneric1Command() As ICommand
        Get
            ' Generic1 is the confirm button for the NavPage constructor and runs the same
            ' validation as OK before returning to the target page.
            Return New RelayCommand(AddressOf OnLocationUpdated)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Raises the OK event and navigates to the Dashboard page
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub OnOK(ByVal NavigateTo As Object)
        GlobalTimer.Timer.Start()
        GlobalTimer.Clock("OnOk clicked on Select Clinic")
        ' Errors from earlier attempts are cleared first, so only the checks below decide IsValid.
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
        Dim AnyAccessSelected As Boolean = IsStateAgencyLevelAccessSelected OrElse IsLocalAgencyLevelAccessSelected OrElse IsClinicLevelAccessSelected
        ' Checks go top-down: a state agency is always required. A missing local agency or clinic
        ' is accepted only if some mode is selected. When higher-level access exists, the error
        ' asks for a mode instead of the missing item.
        If SelectedStateAgency Is Nothing Then
            AddValidationError("SelectedStateAgency", StringTable.Clinic.ValidationErrorMessages.StateAgencyRequired, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
        ElseIf SelectedLocalAgency Is Nothing AndAlso Not AnyAccessSelected Then
            If HasStateAgencyLevelAccess Then
                AddValidationError("LocationType", StringTable.Clinic.ValidationErrorMessages.LocationTypeRequired, MessageType.Erratum)
            Else
                AddValidationError("SelectedLocalAgency", StringTable.Clinic.ValidationErrorMessages.LocalAgencyRequired, MessageType.Erratum)
            End If
            IsValidationErrorSummaryVisible = True
        ElseIf SelectedClinic Is Nothing AndAlso Not AnyAccessSelected Then

            If HasStateAgencyLevelAccess OrElse HasLocalAgencyLevelAccess Then
                AddValidationError("LocationType", StringTable.Clinic.ValidationErrorMessages.LocationTypeRequired, MessageType.Erratum)
            Else
                AddValidationError("SelectedClinic", StringTable.Clinic.ValidationErrorMessages.ClinicRequired, MessageType.Erratum)
            End If
            IsValidationErrorSummaryVisible = True
        Else
            ' Even with every level chosen, a user who has any special access must also pick a
            ' mode.
            If Not AnyAccessSelected AndAlso (HasStateAgencyLevelAccess _
                                             OrElse HasLocalAgencyLevelAccess OrElse HasClinicLevelAccess) Then

                AddValidationError("LocationType", StringTable.Clinic.ValidationErrorMessages.LocationTypeRequired, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            End If
            If IsValid Then

                ' The default is saved even when the work location itself is unchanged.
                SaveDefaultLocation()
                ' Change the work location only when the selection differs from the current location.
                If Not ((IsClinicLevelAccessSelected AndAlso AppUser.LocationContext = LocationContext.Clinic AndAlso Not AppUser.SelectedClinicLocation Is Nothing _
                 AndAlso Not SelectedClinic Is Nothing AndAlso AppUser.SelectedClinicLocation.ID = SelectedClinic.ID) OrElse
                        (IsLocalAgencyLevelAccessSelected AndAlso AppUser.LocationContext = LocationContext.LocalAgency AndAlso Not AppUser.SelectedLocalAgency Is Nothing AndAlso Not SelectedLocalAgency Is Nothing _
                       AndAlso AppUser.SelectedLocalAgency.ID = SelectedLocalAgency.ID AndAlso ((Not AppUser.SelectedClinicLocation Is Nothing AndAlso Not SelectedClinic Is Nothing AndAlso AppUser.SelectedClinicLocation.ID = SelectedClinic.ID) OrElse
            (AppUser.SelectedClinicLocation Is Nothing AndAlso SelectedClinic Is Nothing))) OrElse
                            (IsStateAgencyLevelAccessSelected AndAlso AppUser.LocationContext = LocationContext.StateAgency AndAlso Not AppUser.SelectedStateAgency Is Nothing AndAlso Not SelectedStateAgency Is Nothing _
                       AndAlso AppUser.SelectedStateAgency.ID = SelectedStateAgency.ID AndAlso ((Not AppUser.SelectedLocalAgency Is Nothing AndAlso Not SelectedLocalAgency Is Nothing AndAlso AppUser.SelectedLocalAgency.ID = SelectedLocalAgency.ID) OrElse
            (AppUser.SelectedLocalAgency Is Nothing AndAlso SelectedLocalAgency Is Nothing)) AndAlso
            ((Not AppUser.SelectedClinicLocation Is Nothing AndAlso Not SelectedClinic Is Nothing AndAlso AppUser.SelectedClinicLocation.ID = SelectedClinic.ID) OrElse
            (AppUser.SelectedClinicLocation Is Nothing AndAlso SelectedClinic Is Nothing)))) Then
                    ' The update is skipped when the selection matches the current one. That means
                    ' clinic mode with the same clinic, local agency mode with the same local
                    ' agency and same-or-both-empty clinic, or state mode with the same state
                    ' agency and same-or-both-empty lower levels. For example, current clinic 5 in
                    ' clinic context and clinic 5 chosen skips it, while clinic 6 does not. Each
                    ' level is passed only if it is selected, otherwise Nothing.
                    AppUser.LoggedInUser.SetSelectedWorkLocation(If(IsClinicSelected, SelectedClinic.Clinic, Nothing), If(IsLocalAgencySelected, SelectedLocalAgency.LocalAgency, Nothing), If(IsStateAgencySelected, SelectedStateAgency.StateAgency, Nothing))
                    ' Set AppUserLocationType and location to UI so that People Management lists get updated in Add Family from People Management
                    SetAppUserLocationContext()

                    ' This will send an event that will update all the Services
                    UpdateAppUserPermissions()
                End If

                ' Navigation to the Dashboard happens whether or not the location changed.
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("Dashboard")

            End If
        End If

    End Sub

    ''' <summary>
    ''' Validates like OnOK, adds the target page's own location rules, then returns to that page
    ''' instead of the Dashboard.
    ''' </summary>
    Private Sub OnLocationUpdated(ByVal NavigateTo As Object)
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
        Dim AnyAccessSelected As Boolean = IsStateAgencyLevelAccessSelected OrElse IsLocalAgencyLevelAccessSelected OrElse IsClinicLevelAccessSelected
        If SelectedStateAgency Is Nothing Then
            AddValidationError("SelectedStateAgency", StringTable.Clinic.ValidationErrorMessages.StateAgencyRequired, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
        Else
            ' If the mode is specific to a Clinic or Local Agency then this is checked ...
            Select Case m_NavigateToPageOnRequiredLocationUpdate.LocationType.Name
                ' A LocalAgency target needs a local agency and either local agency or clinic
                ' mode. Exit Sub leaves the error visible without saving anything.
                Case LocationContext.LocalAgency.ToString()
                    If SelectedLocalAgency Is Nothing Then
                        AddValidationError("SelectedLocalAgency", StringTable.Clinic.ValidationErrorMessages.LocalAgencyRequired, MessageType.Erratum)
                        IsValidationErrorSummaryVisible = True
                        Exit Sub
                    ElseIf Not IsLocalAgencyLevelAccessSelected AndAlso Not IsClinicLevelAccessSelected Then
                        AddValidationError("LocalAgencyOrClinicMode", StringTable.Clinic.ValidationErrorMessages.LocalAgencyOrClinicModeRequired, MessageType.Erratum)
                        IsValidationErrorSummaryVisible = True
                        Exit Sub
                    End If
                ' A Clinic target needs a clinic and clinic mode specifically.
                Case LocationContext.Clinic.ToString()
                    If SelectedClinic Is Nothing Then
                        AddValidationError("SelectedClinic", StringTable.Clinic.ValidationErrorMessages.ClinicRequired, MessageType.Erratum)
                        IsValidationErrorSummaryVisible = True
                        Exit Sub
                    ElseIf Not IsClinicLevelAccessSelected Then
                        AddValidationError("ClinicMode", StringTable.Clinic.ValidationErrorMessages.ClinicModeRequired, MessageType.Erratum)
                        IsValidationErrorSummaryVisible = True
                        Exit Sub
                    End If


            End Select
            If Not AnyAccessSelected AndAlso (HasStateAgencyLevelAccess OrElse HasLocalAgencyLevelAccess OrElse HasClinicLevelAccess) Then
                AddValidationError("LocationType", StringTable.Clinic.ValidationErrorMessages.LocationTypeRequired, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            End If
            If IsValid Then

                ' Saving the default and the unchanged-location test match OnOK exactly.
                SaveDefaultLocation()
                ' Change the work location only when the selection differs from the current location.
                If Not ((IsClinicLevelAccessSelected AndAlso AppUser.LocationContext = LocationContext.Clinic AndAlso Not AppUser.SelectedClinicLocation Is Nothing _
              AndAlso Not SelectedClinic Is Nothing AndAlso AppUser.SelectedClinicLocation.ID = SelectedClinic.ID) OrElse
        (IsLocalAgencyLevelAccessSelected AndAlso AppUser.LocationContext = LocationContext.LocalAgency AndAlso Not AppUser.SelectedLocalAgency Is Nothing AndAlso Not SelectedLocalAgency Is Nothing _
         AndAlso AppUser.SelectedLocalAgency.ID = SelectedLocalAgency.ID AndAlso ((Not AppUser.SelectedClinicLocation Is Nothing AndAlso Not SelectedClinic Is Nothing AndAlso AppUser.SelectedClinicLocation.ID = SelectedClinic.ID) OrElse
         (AppUser.SelectedClinicLocation Is Nothing AndAlso SelectedClinic Is Nothing))) OrElse
         (IsStateAgencyLevelAccessSelected AndAlso AppUser.LocationContext = LocationContext.StateAgency AndAlso Not AppUser.SelectedStateAgency Is Nothing AndAlso Not SelectedStateAgency Is Nothing _
                  AndAlso AppUser.SelectedStateAgency.ID = SelectedStateAgency.ID AndAlso ((Not AppUser.SelectedLocalAgency Is Nothing AndAlso Not SelectedLocalAgency Is Nothing AndAlso AppUser.SelectedLocalAgency.ID = SelectedLocalAgency.ID) OrElse
        (AppUser.SelectedLocalAgency Is Nothing AndAlso SelectedLocalAgency Is Nothing)) AndAlso
        ((Not AppUser.SelectedClinicLocation Is Nothing AndAlso Not SelectedClinic Is Nothing AndAlso AppUser.SelectedClinicLocation.ID = SelectedClinic.ID) OrElse
        (AppUser.SelectedClinicLocation Is Nothing AndAlso SelectedClinic Is Nothing)))) Then
                    AppUser.LoggedInUser.SetSelectedWorkLocation(If(IsClinicSelected, SelectedClinic.Clinic, Nothing), If(IsLocalAgencySelected, SelectedLocalAgency.LocalAgency, Nothing), If(IsStateAgencySelected, SelectedStateAgency.StateAgency, Nothing))
                    ' Set AppUserLocationType and location to UI so that People Management lists get updated in Add Family from People Management
                    SetAppUserLocationContext()

                    ' This will send an event that will update all the Services
                    UpdateAppUserPermissions()
                End If

                Dim objNavPage As NavPage = Nothing
                ' The target view must be in the module's navigation dictionary with a non-Nothing
                ' page; otherwise the user only gets a not-accessible status message.
                If NavigationManager.Current.ModuleNavPageDictionary.TryGetValue(m_NavigateToPageOnRequiredLocationUpdate.View, objNavPage) AndAlso Not objNavPage Is Nothing Then

                    ' Targets with any WICCategories first reinitialize navigation and publish the
                    ' individual, or failing that the family, as the current one. With neither
                    ' set, the user goes to "WicSearch" and the target page is not opened.
                    If m_NavigateToPageOnRequiredLocationUpdate.WICCategories.Count <> 0 AndAlso m_PublishIndividual Then

                        If Not m_NavigateToFamilyWithIndividualOnRequiredLocationUpdate Is Nothing Then
                            EventAggregatorservice.EventService.GetEvent(Of Events.InitializeNavigationManager).Publish(True)
                            EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(m_NavigateToFamilyWithIndividualOnRequiredLocationUpdate)
                        ElseIf Not m_NavigateToFamilyOnRequiredLocationUpdate Is Nothing Then
                            EventAggregatorservice.EventService.GetEvent(Of Events.InitializeNavigationManager).Publish(True)
                            EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentFamilyEvent).Publish(m_NavigateToFamilyOnRequiredLocationUpdate)
                        Else
                            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("WicSearch")
                            Exit Sub
                        End If
                    End If
                    ' The stored view model travels in the payload so the target page can be
                    ' reopened with the same view model.
                    EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = m_NavigateToPageOnRequiredLocationUpdate.View.ToString(), .ViewModel = m_NavigateToPageWithViewModelOnRequiredLocationUpdate})
                Else
                    PostStatusMessage(StringTable.Clinic.ValidationErrorMessages.NotAccessibleByUser)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Raises the Cancel event which navigates back to the previous page
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub OnCancel(ByVal Param As Object)
        ' Publishes a navigate-back event with no payload; no selection, default or validation
        ' state is saved.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

End Class

#End Region
