' Drives a family and participant search screen: it holds the search criteria, the location scope
' (clinic, local agency or statewide) and the role check boxes, validates them, runs the query on
' a background task and exposes the results as a bindable collection. A search goes from
' SearchCommand through OnSearch to OnThreadedSearch. That method checks the minimum criteria,
' forces any pending field validation, empties fields that do not apply to the checked roles,
' calls GetSearchResults and then sets per-row navigation flags. Opening a result publishes the
' family and the applicant through the event aggregator and then navigates, choosing the applicant
' from those flags. The location lists and selections belong to each instance; the constructor
' fills them and the scope setters rebuild them. Errors are recorded under property-name keys,
' plus one shared key, FamilySearchMinCriteria, for missing criteria.
Imports System.Collections.ObjectModel
Imports System.Printing
Imports System.Windows
Imports System.Windows.Documents

Imports Tormevo.Framework.Utility
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

Public Class FamilySearch
    Inherits ViewModelBase

#Region " Properties "

    ''' <summary>
    ''' The three location flags act as a radio group: setting one to True clears the other two and
    ''' reloads its list. Setting one to False clears only that flag. Clinic is the starting scope.
    ''' </summary>
    Private m_IsLocationClinic As Boolean = True
    Private m_IsLocationLocalAgency As Boolean = False
    Private m_IsLocationStateWide As Boolean = False
    ''' <summary>
    ''' Role defaults: only parent/guardian is checked. Clearing Select All restores this same
    ''' combination.
    ''' </summary>
    Private m_IsSelectAll As Boolean = False
    Private m_IsParticipant As Boolean = False
    Private m_IsParentorGuardian As Boolean = True
    Private m_IsProxy As Boolean = False
    Private m_IsCaretaker As Boolean = False

    Private m_ParticipantID As String
    Private m_SSN As String
    Private m_FamilyWicID As String
    Private m_FamilyID As Integer?
    Private m_EBTCardNumber As String
    Private m_FirstName As String
    Private m_IsFirstNameExact As Boolean
    Private m_MiddleName As String
    Private m_LastName As String
    Private m_IsLastNameExact As Boolean
    Private m_DateOfBirth As DateTime?
    Private m_IsDateOfBirthExact As Boolean
    ''' <summary>
    ''' Category list taken from ConfigurationVM in the constructor; SelectedWicCategoryValue starts
    ''' at its first entry.
    ''' </summary>
    Private m_WICCategory As IList(Of Lookup.WicCategory)
    ''' <summary>
    ''' After the constructor this holds two entries, a blank first and then "Inactive", because the
    ''' blank is inserted at index 0 after the Add.
    ''' </summary>
    Private m_ParticipantStatus As IList(Of String)
    Private m_AliasName As String
    Private m_MedicaidNumber As String
    Private m_TelephoneNumber As String
    Private m_SelectedWicCategoryItem As String
    ''' <summary>
    ''' GetSearchResults reads CategoryCode from this value. Infant and child codes are filtered
    ''' locally instead of being sent to the query.
    ''' </summary>
    Private m_SelectedWicCategoryValue As Lookup.WicCategory
    ''' <summary>
    ''' GetSearchResults treats a negative index as "no category" and sets SelectedWicCategoryValue
    ''' to Nothing before building the query.
    ''' </summary>
    Private m_SelectedWicCategoryIndex As Integer
    ''' <summary>
    ''' Replaced with a new collection after each search that reaches the query, including one that
    ''' returns no rows.
    ''' </summary>
    Private m_SearchResults As ObservableCollection(Of FamilySearch_Result)
    Private m_IsSearchResultsVisible As Boolean = False
    Private m_SelectedPerson As FamilySearch_Result
    ''' <summary>
    ''' Written from the background task started by the SelectedPerson setter, and set to Nothing
    ''' synchronously when the selection is cleared.
    ''' </summary>
    Private m_CurrentDetails As WicSearchDetails
    Private m_SelectedIndex As Integer
    Private m_EnableApplicantButtons As Boolean
    Private m_CanCreateFamily As Boolean
    Private m_CanPrint As Boolean

    Private m_IsValidationActive As Boolean = True
    Private ReadOnly m_PropertiesToValidate() As String = New String() {"SSN", "TelephoneNumber",
                                                                        "SelectedStateAgency", "SelectedLocalAgency",
                                                                        "SelectedClinic"}

    Private m_SearchHeader As String = "Search Criteria"
    ''' <summary>
    ''' True when the search is hosted inside another view. In that mode a double-click only raises
    ''' events, the per-row navigation flags are not computed, and the applicant commands depend on
    ''' the online-applicant option.
    ''' </summary>
    Private m_UsedAsControl As Boolean

    Private m_ShowApplicantCommands As Boolean = True

    ''' <summary>
    ''' Held per instance. Constructing another FamilySearch, or switching another instance to
    ''' statewide, leaves this list as it is.
    ''' </summary>
    Private m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    ''' <summary>
    ''' Filled from the user's name lists by GetAllClinicWorkLocationForUser. IsLocationLocalAgency
    ''' and IsLocationClinic replace these lists, depending on HideUnassignedLocalAgencies.
    ''' </summary>
    Private m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private m_AllClinicsForUser As List(Of ClinicVM)
    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyVM
    Private m_SelectedClinic As ClinicVM
    Private m_IsSearchCriteriaVisible As Boolean = True
    Private m_IsFamilyCheckBoxVisible As Boolean = True
    Private m_IsParticipantCheckBoxVisible As Boolean = True
    Private m_IsClinicSelectionReadOnly As Boolean

    ''' <summary>
    ''' Passed as the last argument of the query. It starts equal to
    ''' IsShowActiveOnlyFilterAvailable.
    ''' </summary>
    Private m_ShowActive As Boolean
    Private m_IsShowActiveOnlyFilterAvailable As Boolean
    Private m_IsOnlineApplicantOnlyFilterAvailable As Boolean

    ''' <summary>
    ''' Chooses what OnCancel does: False publishes a navigate-back event, True raises
    ''' OnCanceledClicked for the host to handle.
    ''' </summary>
    Private m_OnCancelRaiseEvent As Boolean = False

    ''' <summary>
    ''' Stays 0 until GetMedicaidMaxLength's background task finishes. It is loaded only when the
    ''' participant role is checked.
    ''' </summary>
    Private m_MedicaidNumberMaxLength As Integer

    ''' <summary>
    ''' When NullableExtensions.IsEmpty reports this value empty, the clinic and local-agency scope
    ''' setters use the user's full lists. Otherwise they ask for the vendor-available lists and
    ''' pass this value along.
    ''' </summary>
    Private Property HideUnassignedLocalAgencies As Boolean?

    Private m_ShowCancel As Boolean = False
#End Region

#Region " Events "
    ''' <summary>
    ''' OnSearchResultSelection fires after a non-null SelectedPerson is set. OnSearchClicked fires
    ''' at the end of every threaded search, valid or not. SearchResultActivated and
    ''' SelectedParticipant fire on a double-click in both hosting modes.
    ''' </summary>
    Public Event OnSearchResultSelection()
    Public Event OnSearchClicked()
    Public Event SearchResultActivated()
    Public Event SelectedParticipant(ByVal Participant As FamilySearch_Result)
    Public Event PrintMailingLabelButtonClicked(ByVal Address As Address)
    Public Event OnCanceledClicked()
#End Region

#Region " Initialization "
    ''' <summary>
    ''' The constructor sets the command visibility, the active filter, the category and role
    ''' defaults, and then the location lists and selections. The lists must exist before
    ''' SelectDefaultChoices reads their counts.
    ''' </summary>
    Public Sub New(ByVal UsingAsControl As Boolean,
                   Optional ByVal OnlineApplicantVisible As Boolean = False,
                   Optional ByVal HideUnassignedLocalAgencies As Boolean? = Nothing)
        m_UsedAsControl = UsingAsControl

        ' Inside this block the name refers to the parameter, which shadows the property of the
        ' same name. The next line uses Me. to copy the possibly reset parameter into the
        ' property.
        If (SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies = False)
            'If RestrictVendorManagementToLocalAgencies is False, then set to Nothing so HideUnassigned will be false
            HideUnassignedLocalAgencies = Nothing
        End If
        Me.HideUnassignedLocalAgencies = HideUnassignedLocalAgencies
        'If OnlineVisisible (droplist) is Yes and visible for Control (used as search screen) then
        'use the original caculated value of ShowOnlineApplicantCommands (which will be true if it is a menu item with property
        'showgridrowactions set to False
        If ((m_UsedAsControl And OnlineApplicantVisible) = True) Then
            'set showapplicantcommands to true to show the new family button at the bottom (will be invisible when the search criteria changes)
            m_ShowApplicantCommands = True
            'If OnlineVisible is false (no droplist choice) but UsedAsControl is true
            'then
            'hide all command buttons (new family, seach, clear, cancel)
        ElseIf (m_UsedAsControl And Not OnlineApplicantVisible) Then
            ' Trace: UsingAsControl True with OnlineApplicantVisible False lands here and hides
            ' the commands. UsingAsControl True with True, or UsingAsControl False with either
            ' value, keeps them shown.
            m_ShowApplicantCommands = False
        Else
            m_ShowApplicantCommands = True
        End If

        'turn on/off the active (is inactive = false or inactive=true) filter
        m_IsShowActiveOnlyFilterAvailable = SystemConfiguration.Current.ShowActiveRecords
        ' The query therefore gets False whenever configuration hides the filter, since nothing
        ' else here sets ShowActive.
        m_ShowActive = m_IsShowActiveOnlyFilterAvailable

        m_WICCategory = ConfigurationVM.WicCategories
        ' FirstOrDefault leaves the selection Nothing if configuration supplies no categories. In
        ' that case no category is sent.
        m_SelectedWicCategoryValue = m_WICCategory.FirstOrDefault

        m_ParticipantStatus = New List(Of String)
        m_ParticipantStatus.Add("Inactive")
        m_ParticipantStatus.Insert(0, "")
        ' Goes through the setter so bindings see False. OnThreadedSearch recomputes it after each
        ' search through CanCreateNewFamily.
        CanCreateFamily = False

        ' Must run before SelectDefaultChoices, which calls Count on all three lists and would
        ' fail on Nothing.
        GetAllClinicWorkLocationForUser()
        SelectDefaultChoices()

        'Set the IsSearchResultsVisible as True by Default
        IsSearchResultsVisible = True


    End Sub
#End Region

#Region "Property Methods"

    ''' <summary>Get/Set whether the cancel button is visible.</summary>
    Public Property ShowCancel As Boolean
        Get
            Return m_ShowCancel
        End Get
        Set(ByVal value As Boolean)
            m_ShowCancel = value
            RaisePropertyChanged("ShowCancel")
        End Set
    End Property


    Public Property SearchHeader As String
        Get
            Return m_SearchHeader
        End Get
        Set(ByVal Value As String)
            m_SearchHeader = Value
            RaisePropertyChanged("SearchHeader")
        End Set
    End Property

    ''' <summary>
    ''' Written only through the field inside this class, so the setter's notification is raised
    ''' only if code here calls it.
    ''' </summary>
    Public Property ShowApplicantCommands As Boolean
        Get
            Return m_ShowApplicantCommands
        End Get
        Private Set(ByVal Value As Boolean)
            m_ShowApplicantCommands = Value
            RaisePropertyChanged("ShowApplicantCommands")
        End Set
    End Property

    Public ReadOnly Property StateAgencies As List(Of StateAgencyVM)
        Get
            ' Reloading here also replaces this instance's local agency and clinic lists, not only
            ' the state list.
            If (m_AllStateAgenciesForUser Is Nothing) Then
                ' GetAllClinicWorkLocationForUser rebuilds all three lists from the name lists but
                ' leaves the current selections untouched. A selection can then refer to an item
                ' that is no longer in its list.
                GetAllClinicWorkLocationForUser()
            End If

            Return m_AllStateAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property LocalAgencies As List(Of LocalAgencyVM)
        Get
            Return m_AllLocalAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property Clinics As List(Of ClinicVM)
        Get
            Return m_AllClinicsForUser
        End Get
    End Property

    Public Property SelectedStateAgency As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(ByVal Value As StateAgencyVM)
            ' Validation runs before the notification, so a Nothing value already shows the
            ' SelectedStateAgency error when bindings refresh.
            m_SelectedStateAgency = Value
            Validate("SelectedStateAgency")
            RaisePropertyChanged("SelectedStateAgency")
        End Set
    End Property

    Public Property SelectedLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal Value As LocalAgencyVM)
            ' The IsLocationLocalAgency setter assigns through this property, so its default
            ' choice is validated right away.
            m_SelectedLocalAgency = Value
            Validate("SelectedLocalAgency")
            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property

    Public Property SelectedClinic As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal Value As ClinicVM)
            m_SelectedClinic = Value
            Validate("SelectedClinic")
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property

    ''' <summary>
    ''' Raises no change notification. SearchCommand's CanExecute reads it, so commands re-query it
    ''' without any event from here.
    ''' </summary>
    Public Overridable Property IsSearchCriteriaVisible As Boolean
        Get
            Return m_IsSearchCriteriaVisible
        End Get
        Set(ByVal Value As Boolean)
            m_IsSearchCriteriaVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the criteria flag, this and the next visibility flag are plain fields with no
    ''' notification, so they should be set before the view binds.
    ''' </summary>
    Public Overridable Property IsFamilyCheckBoxVisible As Boolean
        Get
            Return m_IsFamilyCheckBoxVisible

        End Get
        Set(ByVal value As Boolean)
            m_IsFamilyCheckBoxVisible = value
        End Set
    End Property

    Public Overridable Property IsParticipantCheckBoxVisible As Boolean
        Get
            Return m_IsParticipantCheckBoxVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsParticipantCheckBoxVisible = value
        End Set
    End Property

    Public Property IsLocationClinic As Boolean
        Get
            Return m_IsLocationClinic
        End Get
        Set(ByVal value As Boolean)
            ' The flag is stored first. The work below runs only when it becomes True; setting it
            ' to False just notifies, and can leave all three scope flags False.
            m_IsLocationClinic = value

            If (m_IsLocationClinic) Then
                m_IsLocationLocalAgency = False
                m_IsLocationStateWide = False

                ' The vendor path passes a security check on an access code together with
                ' HideUnassignedLocalAgencies, and the returned clinics are wrapped as view models
                ' the same way.
                If NullableExtensions.IsEmpty(HideUnassignedLocalAgencies) Then
                    m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
                Else
                    Dim AvailableClinics = AppUser.LoggedInUser.GetVendorAvailableLocalClinics(SecurityManager.HasAccess(200042, True), HideUnassignedLocalAgencies)
                    m_AllClinicsForUser = ConvertToClinicVM(AvailableClinics)
                End If

                ' An empty list yields a Nothing selection. The field is written directly, so no
                ' SelectedClinic error is recorded at this point.
                If m_AllClinicsForUser.Count > 0 Then
                    If AppUser.SelectedClinicLocation IsNot Nothing Then
                        ' Matches the user's current clinic by ID. If that clinic is not in the
                        ' rebuilt list, FirstOrDefault gives Nothing instead of falling back to
                        ' the first entry.
                        m_SelectedClinic = m_AllClinicsForUser.Where(Function(_CL) _CL.ID = AppUser.SelectedClinicLocation.ID).FirstOrDefault()
                    Else
                        m_SelectedClinic = m_AllClinicsForUser.FirstOrDefault
                    End If
                Else
                    m_SelectedClinic = Nothing
                End If

                ' Because the selection bypassed the validating setter, errors left over from any
                ' scope are cleared here, including the clinic's own.
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")
            End If

            ' Clinics is included because the list object was replaced; the other names cover the
            ' two flags cleared above.
            RaisePropertyChanged("IsLocationClinic",
                                 "IsLocationLocalAgency",
                                 "IsLocationStateWide",
                                 "AgencyWidth",
                                 "Clinics")
        End Set
    End Property

    ''' <summary>
    ''' Returns False in clinic scope and True otherwise. OnThreadedSearch re-raises these
    ''' visibility properties at the end of each search.
    ''' </summary>
    Public ReadOnly Property ShouldClinicbeVisible As Boolean
        Get
            If IsLocationClinic = True Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Hidden in both clinic and local-agency scope, so it reports True only when neither of those
    ''' flags is set.
    ''' </summary>
    Public ReadOnly Property ShouldAgencybeVisible As Boolean
        Get
            If IsLocationClinic = True OrElse IsLocationLocalAgency = True Then
                Return False
            End If

            Return True
        End Get
    End Property

    Public Property IsLocationLocalAgency As Boolean
        Get
            Return m_IsLocationLocalAgency
        End Get
        Set(ByVal value As Boolean)
            ' As with the clinic flag, only a True value rebuilds the list. False merely clears
            ' this flag.
            m_IsLocationLocalAgency = value

            If (m_IsLocationLocalAgency = True) Then
                m_IsLocationClinic = False
                m_IsLocationStateWide = False
                'Check if user's selected Local Agency is assigned to the selected Vendor
                If NullableExtensions.IsEmpty(HideUnassignedLocalAgencies) Then
                    m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
                Else
                    Dim AvailableLocalAgencies = AppUser.LoggedInUser.GetVendorAvailableLocalAgencies(SecurityManager.HasAccess(200042, True), HideUnassignedLocalAgencies)
                    m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AvailableLocalAgencies)
                End If

                ' Assigned through the property, so Validate runs. An empty list or an unmatched
                ' ID gives Nothing and records a SelectedLocalAgency error, which is not among the
                ' errors cleared below.
                If AppUser.SelectedLocalAgency IsNot Nothing Then
                    Me.SelectedLocalAgency = m_AllLocalAgenciesForUser.Where(Function(_LA) _LA.ID = AppUser.SelectedLocalAgency.ID).FirstOrDefault()
                Else
                    Me.SelectedLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault
                End If

                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedStateAgency")
            End If

            RaisePropertyChanged("IsLocationClinic",
                                 "IsLocationLocalAgency",
                                 "IsLocationStateWide",
                                 "AgencyWidth",
                                 "LocalAgencies")
        End Set
    End Property


    ''' <summary>
    ''' True only when neither the local-agency nor the clinic flag is set. In practice that means
    ''' statewide or no scope at all.
    ''' </summary>
    Public ReadOnly Property ShouldLocalAgencybeVisible As Boolean
        Get
            If IsLocationLocalAgency = True OrElse IsLocationClinic = True Then
                Return False
            End If

            Return True
        End Get
    End Property

    Public Property IsLocationStateWide As Boolean
        Get
            Return m_IsLocationStateWide
        End Get
        Set(ByVal value As Boolean)
            m_IsLocationStateWide = value

            ' Unlike the other two scopes, statewide does not read HideUnassignedLocalAgencies and
            ' does not prefer the user's current state agency.
            If (m_IsLocationStateWide = True) Then
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False

                ' The state list is rebuilt from StateAgencies here, while the constructor
                ' fills it from StateAgencyNames.
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                ' Takes the first entry through the validating setter. An empty list therefore
                ' leaves an error on SelectedStateAgency.
                Me.SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault

                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
            End If

            RaisePropertyChanged("IsLocationClinic",
                                 "IsLocationLocalAgency",
                                 "IsLocationStateWide",
                                 "AgencyWidth")
        End Set
    End Property

    Public Property IsParticipant As Boolean
        Get
            Return m_IsParticipant
        End Get
        Set(ByVal Value As Boolean)
            m_IsParticipant = Value

            ' Any role change clears the missing-criteria error. CheckForMinCriteria re-evaluates
            ' it when the next search runs.
            ClearMinCriteriaValidation()

            If Value = True Then
                ' Loads the Medicaid length limit in the background. MedicaidNumberMaxLength is
                ' notified again when the load completes.
                GetMedicaidMaxLength()
            Else
                'DO NOT CLEAR THE MEDICAID NUMBER..
                'IT WILL BE CONFUSING TO THE USER AS THEY MAY NOT REALIZE THAT THE CRITERIA
                'WAS DELETED WITHOUT THEIR KNOWLEDGE, AND RECALLING A FAMILY DUE TO THIS WILL
                'GET THE WRONG PARTICIPANT
            End If

            ' The role and proxy-only names are raised together because IsProxyOnly and
            ' IsSSNProxyOnly are computed from all four role flags.
            RaisePropertyChanged("IsParticipant", "IsParentorGuardian", _
                                 "IsProxy", "IsCaretaker", "IsProxyOnly",
                                 "IsSSNProxyOnly", "MedicaidNumberMaxLength")
        End Set
    End Property

    Public ReadOnly Property ShouldParticipantIdbeVisible As Boolean
        Get
            Return Me.IsParticipant
        End Get
    End Property
    Public ReadOnly Property ShouldParentGuardian1NamebeVisible As Boolean
        Get
            Return Me.IsParticipant
        End Get
    End Property


    Public Property IsSelectAll As Boolean
        Get
            Return m_IsSelectAll
        End Get
        Set(ByVal Value As Boolean)
            ' The role flags are written to their fields directly, bypassing their setters. The
            ' single notification call below then covers all of them.
            m_IsSelectAll = Value

            ClearMinCriteriaValidation()

            If (m_IsSelectAll = True) Then
                ' Select All checks all four roles. Participant is among them, so the Medicaid
                ' limit is loaded here just as in the IsParticipant setter.
                m_IsParticipant = True
                GetMedicaidMaxLength()
                m_IsParentorGuardian = True
                m_IsProxy = True
                m_IsCaretaker = True
            Else
                ' Clearing Select All does not restore what was checked before. It always returns
                ' to the parent/guardian-only default.
                m_IsParticipant = False
                m_IsParentorGuardian = True
                m_IsProxy = False
                m_IsCaretaker = False

                'DO NOT CLEAR THE MEDICAID NUMBER..
                'IT WILL BE CONFUSING TO THE USER AS THEY MAY NOT REALIZE THAT THE CRITERIA
                'WAS DELETED WITHOUT THEIR KNOWLEDGE, AND RECALLING A FAMILY DUE TO THIS WILL
                'GET THE WRONG PARTICIPANT
            End If

            RaisePropertyChanged("IsParticipant", "IsParentorGuardian",
                                 "IsProxy", "IsCaretaker", "IsProxyOnly", "IsSelectAll",
                                 "IsSSNProxyOnly")
        End Set
    End Property

    Public Property IsParentorGuardian As Boolean
        Get
            Return Me.m_IsParentorGuardian
        End Get
        Set(ByVal Value As Boolean)
            ' Each of the three remaining role setters follows the same pattern: store the flag,
            ' drop the missing-criteria error, and notify all role-dependent names.
            Me.m_IsParentorGuardian = Value
            ClearMinCriteriaValidation()
            RaisePropertyChanged("IsParticipant", "IsParentorGuardian",
                                 "IsProxy", "IsCaretaker", "IsProxyOnly",
                                 "IsSSNProxyOnly")
        End Set
    End Property

    Public Property IsProxy As Boolean
        Get
            Return Me.m_IsProxy
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsProxy = Value
            ClearMinCriteriaValidation()
            RaisePropertyChanged("IsParticipant", "IsParentorGuardian",
                                 "IsProxy", "IsCaretaker", "IsProxyOnly",
                                 "IsSSNProxyOnly")
        End Set
    End Property

    Public Property IsCaretaker As Boolean
        Get
            Return m_IsCaretaker
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsCaretaker = Value
            ClearMinCriteriaValidation()
            RaisePropertyChanged("IsParticipant", "IsParentorGuardian",
                                 "IsProxy", "IsCaretaker", "IsProxyOnly",
                                 "IsSSNProxyOnly")
        End Set
    End Property

    ''' <summary>
    ''' Despite the name, this returns False only when proxy is the sole role checked. Example:
    ''' proxy True and the other three False gives Not(True), which is False. Any other combination
    ''' gives True.
    ''' </summary>
    Public ReadOnly Property IsProxyOnly As Boolean
        Get
            Return Not (m_IsProxy = True And
                        m_IsCaretaker = False And
                        m_IsParticipant = False And
                        m_IsParentorGuardian = False)

        End Get
    End Property

    ''' <summary>
    ''' True when configuration shows SSN and the selection is anything other than proxy-only.
    ''' </summary>
    Public ReadOnly Property IsSSNProxyOnly As Boolean
        Get
            Return Me.IsSSNVisible = True AndAlso Me.IsProxyOnly = True
        End Get
    End Property

    Public Property ParticipantID As String
        Get
            ' An empty string reads back as Nothing. The other name getters and AliasName use the
            ' same mapping, so criteria and query arguments never carry "".
            If String.IsNullOrEmpty(Me.m_ParticipantID) Then
                Return Nothing
            Else
                Return m_ParticipantID
            End If
        End Get
        Set(ByVal Value As String)
            Me.m_ParticipantID = Value
            ' Only a non-empty value clears the missing-criteria error. Emptying the field leaves
            ' any existing error as it is.
            If Me.m_ParticipantID IsNot Nothing AndAlso Me.m_ParticipantID.Length > 0 Then
                ClearMinCriteriaValidation()
            End If

            RaisePropertyChanged("ParticipantID")
        End Set
    End Property

    Public Property SSN As String
        Get
            Return m_SSN
        End Get
        Set(ByVal value As String)

            m_SSN = value
            ' Validate runs on every assignment, including the Nothing that OnClear and
            ' ClearDisabledControls assign.
            Validate("SSN")

            ' Only a valid, non-empty SSN counts toward clearing the missing-criteria error. An
            ' invalidly formatted SSN leaves that error in place.
            If HasError("SSN") = False AndAlso String.IsNullOrEmpty(m_SSN) = False Then
                ClearMinCriteriaValidation()
            End If

            RaisePropertyChanged("SSN")
        End Set
    End Property

    Public Property FamilyID As Integer?
        Get
            Return m_FamilyID
        End Get
        Set(ByVal value As Integer?)
            m_FamilyID = value

            RaisePropertyChanged("FamilyID")
        End Set
    End Property

    Public Property FamilyWicID As String
        Get
            Return m_FamilyWicID
        End Get
        Set(ByVal Value As String)
            m_FamilyWicID = Value
            ' The getter returns the stored value unchanged, so OnClear's String.Empty reads back
            ' as "". CheckForMinCriteria counts "" and Nothing alike as empty.
            If String.IsNullOrEmpty(m_FamilyWicID) = False Then
                ClearMinCriteriaValidation()
            End If

            RaisePropertyChanged("FamilyWicID")
        End Set
    End Property

    Public Property EBTCardNumber As String
        Get
            Return m_EBTCardNumber
        End Get
        Set(ByVal value As String)
            m_EBTCardNumber = value
            If String.IsNullOrEmpty(m_EBTCardNumber) = False Then
                ClearMinCriteriaValidation()
            End If

            RaisePropertyChanged("EBTCardNumber")
        End Set
    End Property

    ''' <summary>
    ''' Read from configuration on every access. The view binds it as the card field's length limit.
    ''' </summary>
    Public ReadOnly Property CardNumberMaxLength() As Integer
        Get
            Return SystemConfiguration.Current.EbtCardNumberLength
        End Get
    End Property

    Public Property FirstName As String
        Get
            If String.IsNullOrEmpty(Me.m_FirstName) Then
                Return Nothing
            Else
                Return m_FirstName
            End If
        End Get
        Set(ByVal Value As String)
            Me.m_FirstName = Value
            If Me.m_FirstName IsNot Nothing AndAlso Me.m_FirstName.Length > 0 Then
                ClearMinCriteriaValidation()
            End If


            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property IsFirstNameExact As Boolean
        Get
            Return m_IsFirstNameExact
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsFirstNameExact = Value
            RaisePropertyChanged("IsFirstNameExact")
        End Set
    End Property

    Public Property MiddleName As String
        Get
            If String.IsNullOrEmpty(Me.m_MiddleName) Then
                Return Nothing
            Else
                Return m_MiddleName
            End If
        End Get
        Set(ByVal Value As String)
            Me.m_MiddleName = Value
            If Me.m_MiddleName IsNot Nothing AndAlso Me.m_MiddleName.Length > 0 Then
                ClearMinCriteriaValidation()
            End If
            RaisePropertyChanged("MiddleName")
        End Set
    End Property

    Public Property LastName As String
        Get
            If String.IsNullOrEmpty(Me.m_LastName) Then
                Return Nothing
            Else
                Return m_LastName
            End If
        End Get
        Set(ByVal Value As String)
            Me.m_LastName = Value
            If Me.m_LastName IsNot Nothing AndAlso Me.m_LastName.Length > 0 Then
                ClearMinCriteriaValidation()
            End If

            RaisePropertyChanged("LastName")
        End Set
    End Property

    Public Property IsLastNameExact As Boolean
        Get
            Return m_IsLastNameExact
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsLastNameExact = Value
            RaisePropertyChanged("IsLastNameExact")
        End Set
    End Property

    Public Property DateOfBirth As DateTime?
        Get
            Return m_DateOfBirth
        End Get
        Set(ByVal Value As DateTime?)
            m_DateOfBirth = Value

            ' Validate reads m_DateOfBirth.Value, which throws on an empty nullable. That is why
            ' validation runs only when a value is present, and the error is cleared otherwise.
            If m_DateOfBirth.HasValue Then
                Validate("DateOfBirth")
                If Me.HasError("DateOfBirth") = False AndAlso m_DateOfBirth.HasValue Then
                    ClearMinCriteriaValidation()
                End If
            Else
                ClearValidationErrors("DateOfBirth")
            End If
            RaisePropertyChanged("DateOfBirth")
        End Set
    End Property

    Public Property IsDateOfBirthExact As Boolean
        Get
            Return m_IsDateOfBirthExact
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsDateOfBirthExact = Value
            RaisePropertyChanged("IsDateOfBirthExact")
        End Set
    End Property

    Public Property WicCategories As IList(Of Lookup.WicCategory)
        Get
            Return m_WICCategory
        End Get
        Set(value As IList(Of Lookup.WicCategory))
            ' Assigning a new list raises no notification, and it does not reset
            ' SelectedWicCategoryValue.
            m_WICCategory = value
        End Set
    End Property

    Public Property SelectedWicCategoryItem As String
        Get
            Return Me.m_SelectedWicCategoryItem
        End Get
        Set(ByVal Value As String)
            Me.m_SelectedWicCategoryItem = Value
            RaisePropertyChanged("SelectedWicCategoryItem")
        End Set
    End Property

    Public Property SelectedWicCategoryValue As Lookup.WicCategory
        Get
            Return Me.m_SelectedWicCategoryValue
        End Get
        Set(ByVal Value As Lookup.WicCategory)
            Me.m_SelectedWicCategoryValue = Value
            RaisePropertyChanged("SelectedWicCategoryValue")
        End Set
    End Property

    Public Property SelectedWicCategoryIndex As Integer
        Get
            Return Me.m_SelectedWicCategoryIndex
        End Get
        Set(ByVal Value As Integer)
            ' No notification. GetSearchResults reads the index directly when it builds the query.
            Me.m_SelectedWicCategoryIndex = Value

        End Set
    End Property

    Public Property AliasName As String
        Get
            If String.IsNullOrEmpty(Me.m_AliasName) Then
                Return Nothing
            Else
                Return m_AliasName
            End If
        End Get
        Set(ByVal Value As String)
            ' The alias is passed to the query, but it does not clear the missing-criteria error
            ' and CheckForMinCriteria does not count it. An alias alone therefore cannot satisfy
            ' the minimum.
            Me.m_AliasName = Value

            RaisePropertyChanged("AliasName")
        End Set
    End Property

    Public Property MedicaidNumber As String
        Get
            Return m_MedicaidNumber
        End Get
        Set(ByVal value As String)
            m_MedicaidNumber = value

            ' A non-empty Medicaid number clears the missing-criteria error even when the
            ' participant role is off. CheckForMinCriteria counts it only in the branches that
            ' include the participant role.
            If Me.m_MedicaidNumber IsNot Nothing AndAlso Me.m_MedicaidNumber.Length > 0 Then
                ClearMinCriteriaValidation()
            End If

            RaisePropertyChanged("MedicaidNumber")
        End Set
    End Property

    Public ReadOnly Property MedicaidNumberMaxLength As Integer
        Get
            ' Reads 0 until the threshold has been loaded once. GetMedicaidMaxLength writes the
            ' field directly and notifies in its callback.
            Return m_MedicaidNumberMaxLength
        End Get
    End Property

    Public Property TelephoneNumber As String
        Get
            Return m_TelephoneNumber
        End Get
        Set(ByVal value As String)
            m_TelephoneNumber = value
            Validate("TelephoneNumber")

            ' Example: "5551234" (7 characters) fails the 10-character minimum in Validate, so the
            ' missing-criteria error stays. Empty input passes validation but does not clear the
            ' error either.
            If HasError("TelephoneNumber") = False AndAlso String.IsNullOrEmpty(m_TelephoneNumber) = False Then
                ClearMinCriteriaValidation()
            End If

            RaisePropertyChanged("TelephoneNumber")
        End Set
    End Property

    Public Property SearchResults As ObservableCollection(Of FamilySearch_Result)
        Get
            Return Me.m_SearchResults
        End Get
        Set(ByVal Value As ObservableCollection(Of FamilySearch_Result))
            ' OnThreadedSearch always assigns a new ObservableCollection here rather than changing
            ' the existing one, so bindings rebind on each search.
            Me.m_SearchResults = Value
            RaisePropertyChanged("SearchResults")
        End Set
    End Property

    Public Property IsSearchResultsVisible As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(ByVal Value As Boolean)
            m_IsSearchResultsVisible = Value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
    End Property

    Public Property CurrentDetails As WicSearchDetails
        Get
            Return m_CurrentDetails
        End Get
        Set(ByVal Value As WicSearchDetails)
            m_CurrentDetails = Value
            RaisePropertyChanged("CurrentDetails")
        End Set
    End Property

    Public ReadOnly Property IsSSNVisible As Boolean
        Get
            ' Read live from configuration. The SSN-dependent names are raised with the role
            ' properties, but a configuration change alone raises nothing.
            Return SystemConfiguration.Current.IsSSNVisible
        End Get
    End Property

    Public ReadOnly Property ShowDuplicateIndividuals As Boolean
        Get
            ' Both the configuration switch and a built CurrentDetails are required. While the
            ' background task is still building the details this returns False.
            If SystemConfiguration.Current.AllowDuplicateIndividualLinking AndAlso CurrentDetails IsNot Nothing Then
                Return CurrentDetails.ShowDuplicateIndividuals
            End If
            Return False
        End Get
    End Property

    Public Overridable Property SelectedPerson As FamilySearch_Result
        Get
            Return m_SelectedPerson
        End Get
        Set(ByVal Value As FamilySearch_Result)
            ' The field is set first so the background task and the later calls see the new
            ' person. Setting Nothing clears CurrentDetails synchronously and raises no selection
            ' event.
            Me.m_SelectedPerson = Value

            If (Me.m_SelectedPerson IsNot Nothing) Then
                StartAsynchronousTasksWithCallBack(New Action() {
                                                        Sub()
                                                            ' Loads the family from Cache by FamilyID only when
                                                            ' the result row does not carry one yet. The loaded
                                                            ' family stays on the row for later opens.
                                                            If Me.m_SelectedPerson.Family Is Nothing Then
                                                                Me.m_SelectedPerson.Family = Cache.Retrieve(Of Family)(Me.m_SelectedPerson.FamilyID)
                                                            End If
                                                            ' A row with a WIC category passes its own ID, so
                                                            ' the details can single out that individual. A row
                                                            ' without one passes 0.
                                                            If Me.m_SelectedPerson.WicCategory IsNot Nothing AndAlso Me.m_SelectedPerson.WicCategory.Length > 0 Then
                                                                'Create a list of names for the individuals in the family for duplicate comparison and display.
                                                                Me.m_CurrentDetails = New WicSearchDetails(Me.m_SelectedPerson.Family, Individual.FormatName(Value.FirstName, Value.MiddleName, Value.LastName), Me.m_SelectedPerson.ID)
                                                            Else
                                                                'Create a list of names for the individuals in the family for duplicate comparison and display.
                                                                Me.m_CurrentDetails = New WicSearchDetails(Me.m_SelectedPerson.Family, Individual.FormatName(Value.FirstName, Value.MiddleName, Value.LastName), 0)
                                                            End If
                                                        End Sub}, Sub()
                                                                      ' This second notification runs in the callback once
                                                                      ' the details are built. The one below fires
                                                                      ' immediately, while CurrentDetails may still hold
                                                                      ' the previous person's details.
                                                                      RaisePropertyChanged("SelectedPerson", "CurrentDetails", "ShowDuplicateIndividuals")
                                                                  End Sub)
            Else
                Me.m_CurrentDetails = Nothing
            End If

            'Raise the change though outside of the thread to get the spinner to show
            RaisePropertyChanged("SelectedPerson", "CurrentDetails", "ShowDuplicateIndividuals")

            If (Me.m_SelectedPerson IsNot Nothing) Then
                ' Raised only for a real selection, after the immediate notification. Handlers may
                ' see CurrentDetails before the background task has replaced it.
                RaiseEvent OnSearchResultSelection()
            End If
        End Set
    End Property

    Public Property EnableApplicationButtons As Boolean
        Get
            Return m_EnableApplicantButtons
        End Get
        Set(ByVal value As Boolean)
            m_EnableApplicantButtons = value
            RaisePropertyChanged("EnableApplicationButtons")
        End Set
    End Property

    Public Property CanCreateFamily As Boolean
        Get
            Return m_CanCreateFamily
        End Get
        Set(ByVal value As Boolean)
            m_CanCreateFamily = value
            RaisePropertyChanged("CanCreateFamily")
        End Set
    End Property

    Private m_IsOnlineApplicantSearch As Boolean
    ''' <summary>Get/Set whether the search to be performed will be against Online Applicant data stored at the PXS.</summary>
    Public Property IsOnlineApplicantSearch As Boolean
        Get
            Return m_IsOnlineApplicantSearch
        End Get
        Set(ByVal Value As Boolean)
            ' Passed straight to the query as the online-applicant switch. OnClear resets it to
            ' False.
            m_IsOnlineApplicantSearch = Value
            RaisePropertyChanged("IsOnlineApplicantSearch")
        End Set
    End Property

    Public ReadOnly Property ShouldOnlineApplicantIdbeVisible As Boolean
        Get
            Return Me.IsOnlineApplicantSearch
        End Get
    End Property

    ''' <summary>
    ''' Defaults to True and is written only through the field in this class.
    ''' </summary>
    Private m_ShowOnlineApplicantCommands As Boolean = True
    Public Property ShowOnlineApplicantCommands As Boolean
        Get
            Return m_ShowOnlineApplicantCommands
        End Get
        Private Set(ByVal Value As Boolean)
            m_ShowOnlineApplicantCommands = Value
            RaisePropertyChanged("ShowOnlineApplicantCommands")
        End Set
    End Property

    Public Property IsClinicSelectionReadOnly As Boolean
        Get
            Return m_IsClinicSelectionReadOnly
        End Get
        Set(ByVal Value As Boolean)
            m_IsClinicSelectionReadOnly = Value
            RaisePropertyChanged("IsClinicSelectionReadOnly")
        End Set
    End Property

    Public Property CanPrintLabels As Boolean
        Get
            Return Me.m_CanPrint
        End Get
        Set(value As Boolean)
            Me.m_CanPrint = value
            RaisePropertyChanged("CanPrintLabels")
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new, empty Address. The print event therefore always carries a fresh
    ''' object rather than an address from the search results.
    ''' </summary>
    Public ReadOnly Property Address As Address
        Get
            Return New Address
        End Get
    End Property

    ''' <summary>
    ''' Sent as the last argument of FamilySearch_Result.GetSearchResults. OnClear leaves it
    ''' unchanged.
    ''' </summary>
    Public Property ShowActive As Boolean
        Get
            Return m_ShowActive
        End Get
        Set(ByVal Value As Boolean)
            m_ShowActive = Value
            RaisePropertyChanged("ShowActive")
        End Set
    End Property

    Public Property IsShowActiveOnlyFilterAvailable() As Boolean
        Get
            Return m_IsShowActiveOnlyFilterAvailable
        End Get
        Set(ByVal Value As Boolean)
            m_IsShowActiveOnlyFilterAvailable = Value
            RaisePropertyChanged("IsShowActiveOnlyFilterAvailable")
        End Set
    End Property

    Public Property IsOnlineApplicantOnlyFilterAvailable() As Boolean
        Get
            Return m_IsOnlineApplicantOnlyFilterAvailable
        End Get
        Set(ByVal value As Boolean)
            m_IsOnlineApplicantOnlyFilterAvailable = value
            RaisePropertyChanged("IsOnlineApplicantOnlyFilterAvailable")
        End Set

    End Property

    Public Property OnCancelRaiseEvent As Boolean
        Get
            Return Me.m_OnCancelRaiseEvent
        End Get
        Set(ByVal value As Boolean)
            Me.m_OnCancelRaiseEvent = value
            RaisePropertyChanged("OnCancelRaiseEvent")
        End Set
    End Property

#End Region

#Region " Commands "

    Public ReadOnly Property OpenOnlineFamilyCommand As System.Windows.Input.ICommand
        Get
            ' Each read of a command property returns a new RelayCommand. Here the can-execute
            ' test checks family-view access on every query.
            Return New RelayCommand(AddressOf OpenOnlineFamily,
                                    Function()
                                        Return SecurityManager.HasAccess(Lookup.Securables.FamilyView, True)
                                    End Function)
        End Get
    End Property

    Public ReadOnly Property OpenFamilyCommand As System.Windows.Input.ICommand
        Get
            ' These commands have no can-execute test, so they are always enabled.
            Return New RelayCommand(AddressOf OnOpenFamily)
        End Get
    End Property

    Public ReadOnly Property AddFamilyMemberCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddFamilyMember)
        End Get
    End Property

    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch,
                                    Function()
                                        ' Disabled on a read-only page or when the criteria panel
                                        ' is hidden. IsSearchCriteriaVisible raises no change of
                                        ' its own, so this is re-evaluated only when commands
                                        ' re-query.
                                        Return Not PageIsReadOnly AndAlso
                                               IsSearchCriteriaVisible = True
                                    End Function)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClear,
                                    Function()
                                        Return Not PageIsReadOnly
                                    End Function)
        End Get
    End Property


    Public ReadOnly Property SearchResultsDoubleClickCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchResultsDoubleClick)
        End Get
    End Property

    Public ReadOnly Property PrintMailingLabelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrintMailingLabel)
        End Get
    End Property

    Public Sub OnPrintMailingLabel(e As Object)
        ' The event fires only when there are no validation errors at all, including criteria
        ' errors. The page is marked dirty either way.
        If Me.ValidationErrors.Count = 0 Then
            RaiseEvent PrintMailingLabelButtonClicked(Address)
        End If

        Me.PageIsDirty = True
    End Sub



    'Cancel command added to close this page

    Public ReadOnly Property BPCancelCommand As Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal NavigateTo As Object)
        If Me.OnCancelRaiseEvent = False Then
            ' Publishing Nothing asks the navigation manager to go back. The host-event path
            ' leaves navigation to the listener of OnCanceledClicked.
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        Else
            RaiseEvent OnCanceledClicked()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Builds all three lists from the user's name lists. The scope setters later replace them with
    ''' the full model lists or the vendor-filtered ones.
    ''' </summary>
    Private Sub GetAllClinicWorkLocationForUser()
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencyNames)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencyNames)
        m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.ClinicNames)
    End Sub

    ''' <summary>
    ''' Writes the selection fields directly, so it neither validates nor notifies.
    ''' CheckPreSaveValidation validates any selection that has not yet been validated.
    ''' </summary>
    Public Sub SelectDefaultChoices()
        ' For each list the same rule applies. An empty list gives Nothing. Otherwise the user's
        ' current choice is matched by ID, which gives Nothing when it is absent, or the first
        ' item is used when the user has no choice.
        If m_AllStateAgenciesForUser.Count > 0 Then
            If AppUser.SelectedStateAgency IsNot Nothing Then
                m_SelectedStateAgency = m_AllStateAgenciesForUser.Where(Function(_SA) _SA.ID = AppUser.SelectedStateAgency.ID).FirstOrDefault()
            Else
                m_SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault
            End If
        Else
            m_SelectedStateAgency = Nothing
        End If

        If m_AllLocalAgenciesForUser.Count > 0 Then
            If AppUser.SelectedLocalAgency IsNot Nothing Then
                m_SelectedLocalAgency = m_AllLocalAgenciesForUser.Where(Function(_LA) _LA.ID = AppUser.SelectedLocalAgency.ID).FirstOrDefault()
            Else
                m_SelectedLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault
            End If
        Else
            m_SelectedLocalAgency = Nothing
        End If

        If m_AllClinicsForUser.Count > 0 Then
            If AppUser.SelectedClinicLocation IsNot Nothing Then
                m_SelectedClinic = m_AllClinicsForUser.Where(Function(_CL) _CL.ID = AppUser.SelectedClinicLocation.ID).FirstOrDefault()
            Else
                m_SelectedClinic = m_AllClinicsForUser.FirstOrDefault
            End If
        Else
            m_SelectedClinic = Nothing
        End If
    End Sub

    ''' <summary>
    ''' These three converters wrap each model item in a new view model, in input order. The input
    ''' list must not be Nothing, because For Each over Nothing throws.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(ByVal StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)

        Dim List As New List(Of StateAgencyVM)
        Dim Item As StateAgencyVM
        For Each iItem As StateAgency In StateAgencies
            Item = New StateAgencyVM With {.StateAgency = iItem}
            List.Add(Item)
        Next

        Return List

    End Function

    Private Function ConvertToLocalAgencyVM(ByVal LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)

        Dim List As New List(Of LocalAgencyVM)
        Dim Item As LocalAgencyVM
        For Each iItem As LocalAgency In LocalAgencies
            Item = New LocalAgencyVM
            Item.LocalAgency = iItem
            List.Add(Item)
        Next

        Return List

    End Function

    Private Function ConvertToClinicVM(ByVal Clinics As IList(Of Model.Clinic)) As List(Of ClinicVM)

        Dim List As New List(Of ClinicVM)
        Dim Item As ClinicVM
        For Each iItem As Model.Clinic In Clinics
            Item = New ClinicVM
            Item.Clinic = iItem
            List.Add(Item)
        Next

        Return List

    End Function

    Private Sub OnAddFamilyMember(ByVal Value As Object)
        ' Adding a member only navigates to the applicant view. It publishes no family or
        ' individual.
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)().Publish("ApplicantView")
    End Sub

    Private Sub OnOpenFamily(ByVal value As Object)
        ' The loading indicator goes on here. The threaded worker turns it off before it publishes
        ' the navigation.
        EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Publish(True)

        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedOpenFamily, value)})
    End Sub

    Private Sub OpenOnlineFamily(ByVal value As Object)
        EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Publish(True)

        ' Same pattern as OnOpenFamily, but the worker builds an ApplicantVM and does not publish
        ' current-family or applicant events.
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedOpenOnlineFamily, value)})
    End Sub

    Private Sub OnThreadedOpenFamily(ByVal value As Object)
        Dim id As Integer
        Dim selectedIndividual As Individual = Nothing

        If value Is Nothing Then
            'The search issue was that the pin in the map was clicked
            id = m_SelectedPerson.FamilyID
        ElseIf value.GetType().Name = "EventParameters" Then
            'The search issue was that the icon in the grid was clicked
            id = m_SelectedPerson.FamilyID
        Else
            'The search issue was that one of the buttons below the map was clicked
            id = DirectCast(value, Integer)
        End If

        ' The rest of this worker reads m_SelectedPerson, not the command argument, so a person
        ' must already be selected.
        If Me.SelectedPerson.Family Is Nothing Then
            SelectedPerson.Family = Cache.Retrieve(Of Family)(m_SelectedPerson.FamilyID)
        End If

        ' A role of "i" in either case marks an individual row; its record is found by ID among
        ' the family's members. Family rows leave selectedIndividual Nothing, which leads into the
        ' role-based choice below.
        If SelectedPerson.Role.ToLower = "i" Then
            'SELECTED PERSON WAS AN INDIVIDUAL - GET SELECTED INDIVIDUAL
            selectedIndividual = (From _Item In m_SelectedPerson.Family.AllIndividuals
                                Where _Item.ID = m_SelectedPerson.ID).FirstOrDefault()
        End If

        ' The chosen person's family is the current family, whichever member becomes the applicant below.
        EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentFamilyEvent)().Publish(m_SelectedPerson.Family)

        ' When the clicked person is an individual, that person becomes the applicant whatever the
        ' navigation flags say.
        If Not selectedIndividual Is Nothing Then

            EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent)().Publish(selectedIndividual)

        Else
            Dim UpdateCurrentFamily As Family = Nothing

            ' The family was already filled from Cache above when it was missing. The fallback
            ' here repeats that lookup if it is still Nothing.
            If (m_SelectedPerson.Family IsNot Nothing) Then
                UpdateCurrentFamily = m_SelectedPerson.Family
            Else
                UpdateCurrentFamily = Cache.Retrieve(Of Family)(m_SelectedPerson.FamilyID)
            End If

            ' With both flags True no applicant event is published; only the family is published
            ' again. OnThreadedSearch leaves both flags True unless its family-row check narrowed
            ' them.
            If (m_SelectedPerson.CanNavigateToChildOrInfant = True AndAlso m_SelectedPerson.CanNavigateToWoman = True) Then
                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentFamilyEvent)().Publish(UpdateCurrentFamily)

            ElseIf (m_SelectedPerson.CanNavigateToWoman = False) Then
                'SELECTED PERSON COULD NOT NAVIGATE TO WOMAN - GET A CHILD OR INFANT
                selectedIndividual = UpdateCurrentFamily.AllIndividuals(0)
                ' Starts from the first member. If that member is a pregnant, breastfeeding or
                ' postpartum woman, the first child or infant is used instead, or Nothing when the
                ' family has none.
                If (selectedIndividual.GetWICCategory() = WicCategory.Pregnant OrElse selectedIndividual.GetWICCategory() = WicCategory.Breastfeeding OrElse selectedIndividual.GetWICCategory() = WicCategory.PostPartumWomen) Then
                    selectedIndividual = (From _Item In UpdateCurrentFamily.AllIndividuals
                                        Where _Item.GetWICCategory() = WicCategory.Child OrElse _Item.GetWICCategory() = WicCategory.Infant).FirstOrDefault()
                End If

                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent)().Publish(selectedIndividual)
            ElseIf (m_SelectedPerson.CanNavigateToChildOrInfant = False) Then
                'SELECTED PERSON COULD NOT NAVIGATE TO CHILD OR INFANT - GET A WOMAN
                selectedIndividual = UpdateCurrentFamily.AllIndividuals(0)
                ' The mirror case: a first member who is a child or infant is replaced by the
                ' first woman in one of the three women's categories, or Nothing when there is
                ' none.
                If (selectedIndividual.GetWICCategory() = WicCategory.Child OrElse selectedIndividual.GetWICCategory() = WicCategory.Infant) Then
                    selectedIndividual = (From _Item In UpdateCurrentFamily.AllIndividuals
                                        Where _Item.GetWICCategory() = WicCategory.Pregnant OrElse _Item.GetWICCategory() = WicCategory.Breastfeeding OrElse _Item.GetWICCategory() = WicCategory.PostPartumWomen).FirstOrDefault()
                End If

                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent)().Publish(selectedIndividual)
            End If

        End If

        ' The loading indicator goes off before the target view is chosen and the navigation is
        ' published.
        EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Publish(False)

        Dim NavigationMgrView As String = "FamilyView"
        ' The destination defaults to "FamilyView". If the left menu has a "Certification" item
        ' with children, the first child's view is used instead.
        If ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems IsNot Nothing Then
            Dim Certification As NavMenuItem = ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems.Where(Function(x) x.LinkText = "Certification").FirstOrDefault()
            If Certification IsNot Nothing AndAlso Certification.Children.Count > 0 Then
                NavigationMgrView = Certification.Children.Item(0).View
            End If
        End If
        ' Results are hidden before navigation, so returning to this page shows the criteria
        ' without the previous grid.
        IsSearchResultsVisible = False
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)().Publish(NavigationMgrView)

    End Sub

    Private Sub OnThreadedOpenOnlineFamily(ByVal value As Object)
        If Me.m_SelectedPerson.Family Is Nothing Then
            ' Unlike the regular open, this loads the family through Family.GetFamily instead of
            ' Cache.
            SelectedPerson.Family = Family.GetFamily(m_SelectedPerson.FamilyID)
        End If
        EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Publish(False)

        ' The payload carries a new ApplicantVM built for the family with Nothing as its second
        ' argument, so the applicant view receives a ready view model instead of a view name
        ' alone.
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)().Publish(
             New NavMgrNavigationPayload With {.View = "ApplicantView",
                                              .ViewModel = New ApplicantVM(m_SelectedPerson.Family, Nothing)})

    End Sub

    Private Sub OnSearchResultsDoubleClick(ByVal e As Object)
        ' Only a standalone search opens the family itself. It passes Nothing so the worker uses
        ' m_SelectedPerson, and it chooses the online or regular path from the clicked row.
        If m_UsedAsControl = False Then
            If CType(e, FamilySearch_Result).IsOnlineApplicant = False Then
                OnOpenFamily(Nothing)
            Else
                OpenOnlineFamily(Nothing)
            End If
        End If

        ' The argument must be a FamilySearch_Result. Both events below are raised in either
        ' hosting mode, after any open has been started.
        Dim SelectedParticipant = CType(e, FamilySearch_Result)

        RaiseEvent SearchResultActivated()
        RaiseEvent SelectedParticipant(SelectedParticipant)
    End Sub

    Private Sub OnSearch(ByVal NavigateTo As Object)
        ' IsPageLoading is set True on the calling thread. OnThreadedSearch sets it back to False
        ' at the end of every path.
        Me.IsPageLoading = True
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, NavigateTo)})
    End Sub


    ''' <summary>
    ''' Clears and notifies only when the error is present, so the many setters that call this do
    ''' not raise a notification on each keystroke.
    ''' </summary>
    Private Sub ClearMinCriteriaValidation()
        If HasError("FamilySearchMinCriteria") Then
            ClearValidationErrors("FamilySearchMinCriteria")
            RaisePropertyChanged("FamilySearchMinCriteria")
        End If
    End Sub


    ''' <summary>
    ''' Returns True when criteria are missing. When no role is checked it also returns True but
    ''' adds no error, so OnThreadedSearch, which checks HasError, goes on to its "criteria missing"
    ''' message.
    ''' </summary>
    Private Function CheckForMinCriteria() As Boolean
        ClearValidationErrors("FamilySearchMinCriteria")
        'Search Option Missing criteria:
        'If IsParentorGuardian is checked and IsParticipant is not checked
        '    Search Criteria is not provided in any of the Applicant’s Parent or Guardian name fields or EBT Card Number.
        'If IsParticipant is checked and IsParentorGuardian is not checked
        '    Search Criteria is not provided for any of the Participant name fields or Medicaid Number
        'If IsParentorGuardian  is checked and IsParticipant is checked
        '    Search Criteria is not provided for any of the Applicant fields: 
        'Family FWIC ID
        'EBT card number 
        'Applicant’s Participant ID
        'Parent or Guardian last name 
        'Participant last name
        'Parent or Guardian first name 
        'Participant first name
        'Parent or Guardian middle name
        'Participant middle name
        'Phone number
        'Date of Birth
        'SSN (if this field is visible)
        'Medicaid Number
        If (Me.IsParentorGuardian OrElse Me.IsParticipant OrElse Me.IsCaretaker) OrElse Me.IsProxy Then
            ' Branches, checked in order: both parent and participant; participant without parent;
            ' parent without participant; proxy alone; otherwise caretaker, with or without proxy.
            ' Each adds the error when every field it counts is empty.
            If (Me.IsParentorGuardian AndAlso Me.IsParticipant) Then
                'Search by WicID(Family ID)
                ' OrElse ApplicantID (Participant ID-Tables.Individuals)
                ' OrElse Last Name (Parent/Guardian (2)-Tables.Individuals
                ' OrElse Last Name (Participant (1)-Tables.Individuals
                ' OrElse First Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse First Name (Participant (1)-Tables.Individuals
                ' OrElse Middle Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse Middle Name (Participant (2)-Tables.Individuals
                ' OrElse Phone
                ' OrElse DOB (BirthDate (Parent/Guardian (4)-Tables.Individuals
                ' OrElse DOB (BirthDate (Participant (3)-Tables.Individuals
                ' OrElse SSN 
                ' OrElse Medicaid number
                ' OrElse EBT Card Number

                If String.IsNullOrEmpty(Me.FamilyWicID) AndAlso
                   String.IsNullOrEmpty(Me.LastName) AndAlso
                   String.IsNullOrEmpty(Me.FirstName) AndAlso
                   String.IsNullOrEmpty(Me.MiddleName) AndAlso
                   String.IsNullOrEmpty(Me.TelephoneNumber) AndAlso
                   Not Me.DateOfBirth.HasValue AndAlso
                   String.IsNullOrEmpty(Me.ParticipantID) AndAlso
                   String.IsNullOrEmpty(Me.SSN) AndAlso
                   String.IsNullOrEmpty(Me.MedicaidNumber) AndAlso
                   String.IsNullOrEmpty(Me.EBTCardNumber) Then
                    ' With both parent and participant checked, every criterion counts, both
                    ' Medicaid and EBT included.
                    Me.AddValidationError("FamilySearchMinCriteria", StringTable.FamilySearch.SearchOptionMissing, MessageType.Erratum)

                End If
            ElseIf (Me.IsParticipant AndAlso Not Me.IsParentorGuardian) Then
                'Search by WicID(Family ID)
                ' OrElse ApplicantID (Participant ID-Tables.Individuals)
                ' OrElse Last Name (Parent/Guardian (2)-Tables.Individuals
                ' OrElse Last Name (Participant (1)-Tables.Individuals
                ' OrElse First Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse First Name (Participant (1)-Tables.Individuals
                ' OrElse Middle Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse Middle Name (Participant (2)-Tables.Individuals
                ' OrElse Phone
                ' OrElse DOB (BirthDate (Parent/Guardian (4)-Tables.Individuals
                ' OrElse DOB (BirthDate (Participant (3)-Tables.Individuals
                ' OrElse SSN 
                ' OrElse Medicaid number
                If String.IsNullOrEmpty(Me.FamilyWicID) AndAlso
                   String.IsNullOrEmpty(Me.LastName) AndAlso
                   String.IsNullOrEmpty(Me.FirstName) AndAlso
                   String.IsNullOrEmpty(Me.MiddleName) AndAlso
                   String.IsNullOrEmpty(Me.TelephoneNumber) AndAlso
                   Not Me.DateOfBirth.HasValue AndAlso
                   String.IsNullOrEmpty(Me.ParticipantID) AndAlso
                   String.IsNullOrEmpty(Me.SSN) AndAlso
                   String.IsNullOrEmpty(Me.MedicaidNumber) Then
                    ' Participant without parent counts Medicaid but not the EBT card number.
                    ' Example: only an EBT number entered gives this error.
                    Me.AddValidationError("FamilySearchMinCriteria", StringTable.FamilySearch.SearchOptionMissing, MessageType.Erratum)

                End If
            ElseIf (Me.IsParentorGuardian AndAlso Not Me.IsParticipant) Then
                'Search by WicID(Family ID)
                ' OrElse Last Name (Parent/Guardian (2)-Tables.Individuals
                ' OrElse Last Name (Participant (1)-Tables.Individuals
                ' OrElse First Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse First Name (Participant (1)-Tables.Individuals
                ' OrElse Middle Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse Middle Name (Participant (2)-Tables.Individuals
                ' OrElse Phone
                ' OrElse DOB (BirthDate (Parent/Guardian (4)-Tables.Individuals
                ' OrElse DOB (BirthDate (Participant (3)-Tables.Individuals
                ' OrElse SSN 
                ' OrElse EBT Card Number
                If String.IsNullOrEmpty(Me.FamilyWicID) AndAlso
                   String.IsNullOrEmpty(Me.LastName) AndAlso
                   String.IsNullOrEmpty(Me.FirstName) AndAlso
                   String.IsNullOrEmpty(Me.MiddleName) AndAlso
                   String.IsNullOrEmpty(Me.TelephoneNumber) AndAlso
                   Not Me.DateOfBirth.HasValue AndAlso
                   String.IsNullOrEmpty(Me.SSN) AndAlso
                   String.IsNullOrEmpty(Me.EBTCardNumber) Then
                    ' Parent without participant counts EBT but not Medicaid or the participant
                    ' ID. Example: only a Medicaid number entered gives this error.
                    Me.AddValidationError("FamilySearchMinCriteria", StringTable.FamilySearch.SearchOptionMissing, MessageType.Erratum)

                End If
            ElseIf (Me.IsProxy AndAlso Not Me.IsParentorGuardian AndAlso Not Me.IsParticipant AndAlso Not Me.IsCaretaker) Then
                'Search by WicID(Family ID)
                'OrElse Last Name (Parent/Guardian (2)-Tables.Individuals
                ' OrElse Last Name (Participant (1)-Tables.Individuals
                ' OrElse First Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse First Name (Participant (1)-Tables.Individuals
                ' OrElse Middle Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse Middle Name (Participant (2)-Tables.Individuals                
                ' SSN is not counted: proxies hold no SSN, and it is cleared before the search.
                If String.IsNullOrEmpty(Me.FamilyWicID) AndAlso
                   String.IsNullOrEmpty(Me.LastName) AndAlso
                   String.IsNullOrEmpty(Me.FirstName) AndAlso
                   String.IsNullOrEmpty(Me.MiddleName) Then
                    ' Proxy alone counts only the family WIC ID and the three name fields. Date of
                    ' birth and phone are not counted here.
                    Me.AddValidationError("FamilySearchMinCriteria", StringTable.FamilySearch.SearchOptionMissing, MessageType.Erratum)
                End If
            Else
                'Search by WicID(Family ID)
                ' OrElse Last Name (Parent/Guardian (2)-Tables.Individuals
                ' OrElse Last Name (Participant (1)-Tables.Individuals
                ' OrElse First Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse First Name (Participant (1)-Tables.Individuals
                ' OrElse Middle Name (Parent/Guardian (3)-Tables.Individuals
                ' OrElse Middle Name (Participant (2)-Tables.Individuals
                ' OrElse Phone
                ' OrElse DOB (BirthDate (Parent/Guardian (4)-Tables.Individuals
                ' OrElse DOB (BirthDate (Participant (3)-Tables.Individuals
                ' OrElse SSN 
                If String.IsNullOrEmpty(Me.FamilyWicID) AndAlso
                   String.IsNullOrEmpty(Me.LastName) AndAlso
                   String.IsNullOrEmpty(Me.FirstName) AndAlso
                   String.IsNullOrEmpty(Me.MiddleName) AndAlso
                   String.IsNullOrEmpty(Me.TelephoneNumber) AndAlso
                   Not Me.DateOfBirth.HasValue AndAlso
                   String.IsNullOrEmpty(Me.SSN) Then
                    ' Caretaker without parent or participant counts names, WIC ID, phone, date of
                    ' birth and SSN, but neither Medicaid nor EBT.
                    Me.AddValidationError("FamilySearchMinCriteria", StringTable.FamilySearch.SearchOptionMissing, MessageType.Erratum)
                End If
            End If
            If Me.HasError("FamilySearchMinCriteria") Then
                RaisePropertyChanged("FamilySearchMinCriteria")
            End If
            ' Reports the error state rather than a separate flag, so a caller can rely on either
            ' this return value or HasError.
            Return Me.HasError("FamilySearchMinCriteria")
        Else
            Return True
        End If
    End Function

    Private Sub OnThreadedSearch(ByVal NavigateTo As Object)
        ' The return value is ignored; the next line reads the error key instead.
        CheckForMinCriteria()

        If Not Me.HasError("FamilySearchMinCriteria") Then
            ' Pending field validation runs only when the criteria are sufficient, so a
            ' missing-criteria search does not also show unrelated field errors.
            CheckPreSaveValidation()
        End If

        If Me.IsValid Then
            ' Runs after validation. Its assignments go through the setters, so the emptied SSN,
            ' phone and date are validated again as empty.
            ClearDisabledControls()

            ' The same role test as in CheckForMinCriteria. With no role checked the query is
            ' skipped and the criteria-missing message is posted.
            If (Me.IsParentorGuardian OrElse Me.IsParticipant OrElse Me.IsCaretaker) OrElse Me.IsProxy Then
                Dim FamilySerachResults As List(Of FamilySearch_Result) = GetSearchResults().ToList()

                If FamilySerachResults IsNot Nothing AndAlso FamilySerachResults.Count > 0 Then
                    'Chk if the user has access to Tips and 
                    If (Not m_UsedAsControl) Then
                        ' Each tuple reports access to certification pages. Item1 acts as the
                        ' women's side and Item2 as the child/infant side, as the branches below
                        ' use them. The first call passes Nothing and the second passes "i".
                        Dim TipsAccess As Tuple(Of Boolean, Boolean) = ParticipantServicesNavigationManager.Current.UserHasAccessToAtleastOneCertificationModulePage(Nothing, Nothing)
                        Dim TipsAccessWic As Tuple(Of Boolean, Boolean) = ParticipantServicesNavigationManager.Current.UserHasAccessToAtleastOneCertificationModulePage("i", Nothing)
                        For Each _Result As FamilySearch_Result In FamilySerachResults
                            'If user has access to at least one mod page then set it to true so
                            'change in method ApplyGridRowSecurity in ParticipantServicesNavigationManager will check again
                            _Result.CanNavigateToWoman = True
                            ' Both navigation flags start True for every row. Only the family-row
                            ' check below can narrow them, and OnThreadedOpenFamily chooses the
                            ' applicant from them.
                            _Result.CanNavigateToChildOrInfant = True
                            ' With access to both sides in either tuple, every row can open the
                            ' family folder and no narrowing happens.
                            If TipsAccess.Item1 = True AndAlso TipsAccess.Item2 = True Then
                                'user has access to both Child/infant and Pregnant/Postpartum.  Can naviagte to anyone
                                _Result.CanNavigateToFamilyFolder = True
                            Else
                                If (TipsAccessWic.Item1 = True AndAlso TipsAccessWic.Item2 = True) Then
                                    'user has access to both Child/Infant and Pregnant/Postpartum.  Can naviagte to anyone
                                    _Result.CanNavigateToFamilyFolder = True
                                Else
                                    ' Individual rows get folder access from the side matching
                                    ' their category: "I" or "C" uses Item2, any other category
                                    ' uses Item1.
                                    If _Result.Role.ToLower = "i" Then
                                        'The result is an individual
                                        If _Result.WicCategory = "I" OrElse _Result.WicCategory = "C" Then
                                            'when the result is child 
                                            _Result.CanNavigateToFamilyFolder = TipsAccessWic.Item2
                                        Else
                                            _Result.CanNavigateToFamilyFolder = TipsAccessWic.Item1
                                        End If
                                    Else
                                        'The result is a family.  If the family has a pregnant woman or postpartum woman, then can navigate to anybody
                                        Dim lstIndividual As List(Of Individual)
                                        ' Family rows need the member list, read from the row's
                                        ' family when it has one or from Cache by FamilyID
                                        ' otherwise.
                                        If _Result.Family IsNot Nothing Then
                                            lstIndividual = _Result.Family.AllIndividuals
                                        Else
                                            lstIndividual = Cache.Retrieve(Of Family)(_Result.FamilyID).AllIndividuals
                                        End If
                                        If lstIndividual IsNot Nothing AndAlso lstIndividual.Count > 0 Then
                                            Dim lstWicCat As List(Of WicCategory) = (From _Item In lstIndividual Select _Item.GetWICCategory()).ToList()
                                            ' Example: a family with a pregnant member and an
                                            ' infant, with Item1 True and Item2 False. The first
                                            ' clause holds, so the folder opens,
                                            ' CanNavigateToChildOrInfant becomes False and
                                            ' CanNavigateToWoman True, and opening the family then
                                            ' picks a woman as applicant.
                                            If (TipsAccessWic.Item1 = True AndAlso
                                                (lstWicCat.Contains(WicCategory.Breastfeeding) OrElse
                                                 lstWicCat.Contains(WicCategory.PostPartumWomen) OrElse
                                                 lstWicCat.Contains(WicCategory.Pregnant))) OrElse
                                            (TipsAccessWic.Item2 = True AndAlso (lstWicCat.Contains(WicCategory.Child) OrElse
                                                                                 lstWicCat.Contains(WicCategory.Infant))) Then
                                                ' When neither clause holds,
                                                ' CanNavigateToFamilyFolder keeps whatever value the
                                                ' row came with, and both navigation flags stay
                                                ' True.
                                                _Result.CanNavigateToFamilyFolder = True
                                                _Result.CanNavigateToChildOrInfant = TipsAccessWic.Item2
                                                _Result.CanNavigateToWoman = TipsAccessWic.Item1
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Labels can be printed only when the last search returned rows.
                    CanPrintLabels = True

                    SearchResults = New ObservableCollection(Of FamilySearch_Result)(FamilySerachResults)

                Else
                    CanPrintLabels = False

                    SearchResults = New ObservableCollection(Of FamilySearch_Result)(FamilySerachResults)
                End If

                ' Recomputed on every search that reaches the query, from current access and the
                ' current clinic's inactive state.
                Me.CanCreateFamily = CanCreateNewFamily()

                If Not m_SearchResults Is Nothing AndAlso m_SearchResults.Count > 0 Then
                    Me.IsSearchResultsVisible = True
                    Me.EnableApplicationButtons = True
                Else
                    Me.EnableApplicationButtons = False
                    ' Zero rows keeps IsSearchResultsVisible at its previous value and only
                    ' disables the applicant buttons.
                    PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
                End If


            Else
                Me.EnableApplicationButtons = False
                PostStatusMessage(StringTable.FamilySearch.SearchCriteriaMissing)
            End If
        Else
            ' Validation failures show the error summary. Results, buttons and label printing keep
            ' their previous state.
            Me.IsValidationErrorSummaryVisible = True

        End If

        ' Raised on every path, so a host can react even when the search was rejected.
        RaiseEvent OnSearchClicked()

        Me.IsPageLoading = False

        ' This looks takes care of the filters that were causing issues when all they entered is the date to be processed
        RaisePropertyChanged("ShouldClinicbeVisible",
                             "ShouldAgencybeVisible",
                             "ShouldLocalAgencybeVisible",
                             "ShouldParticipantIdbeVisible",
                             "ShouldParentGuardian1NamebeVisible",
                             "ShouldOnlineApplicantIdbeVisible",
                             "ShowApplicantCommands")
    End Sub

    Private Sub OnClear(ByVal ClearSearchobj As Object)
        ' Resetting the scope to clinic rebuilds the clinic list and reselects the user's clinic
        ' before the fields below are cleared.
        IsLocationClinic = True
        ParticipantID = Nothing
        SSN = Nothing
        ' String.Empty here and Nothing elsewhere are treated the same, since every check uses
        ' IsNullOrEmpty.
        FamilyWicID = String.Empty
        EBTCardNumber = Nothing
        FirstName = Nothing
        IsFirstNameExact = False
        MiddleName = Nothing
        LastName = Nothing
        IsLastNameExact = False
        IsDateOfBirthExact = False
        DateOfBirth = Nothing
        AliasName = Nothing
        MedicaidNumber = Nothing
        TelephoneNumber = Nothing
        SelectedWicCategoryItem = Nothing
        ' Returns the roles to parent/guardian only. The Medicaid limit already loaded stays as it
        ' is.
        IsSelectAll = False
        IsOnlineApplicantSearch = False

        ' When a current clinic exists, the selection becomes a new ClinicVM wrapping it rather
        ' than an item from Clinics. SearchResults, ShowActive and SelectedWicCategoryValue are
        ' left unchanged.
        If Model.Clinic.Current IsNot Nothing Then
            SelectedClinic = New ClinicVM(Model.Clinic.Current)
        End If
    End Sub

    Private Sub ClearDisabledControls()
        ' This block runs only when proxy is the sole role checked (IsProxyOnly False). The
        ' proxy-only minimum-criteria branch does not count date of birth or phone, and date of
        ' birth, phone and SSN are all emptied here before the query is built, so SSN does not
        ' count there either.
        If Me.IsProxyOnly = False Then
            Me.DateOfBirth = Nothing
            Me.IsDateOfBirthExact = False
            Me.TelephoneNumber = Nothing
            Me.SSN = Nothing
        End If

        ' Participant-only criteria are emptied when the participant role is off, so they cannot
        ' narrow a search that no longer includes participants.
        If Me.IsParticipant = False Then
            Me.SelectedWicCategoryItem = Nothing
            Me.MedicaidNumber = Nothing
            Me.ParticipantID = Nothing
        End If

        ' The EBT card number is sent only for searches that include the parent/guardian role.
        If Me.IsParentorGuardian = False Then
            Me.EBTCardNumber = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds the query arguments from the current scope, roles and criteria, calls
    ''' FamilySearch_Result.GetSearchResults, and applies the infant/child category filter to the
    ''' returned rows.
    ''' </summary>
    Public Function GetSearchResults() As IList(Of FamilySearch_Result)
        Dim vendorId As Integer
        Dim locationId As Short

        Try
            Dim wicCategory As String = String.Empty
            Dim selectWicCategory As String = String.Empty
            ' A negative index means nothing is selected in the category list, so any stale
            ' category value is dropped.
            If SelectedWicCategoryIndex < 0 Then
                SelectedWicCategoryValue = Nothing
            End If
            If SelectedWicCategoryValue IsNot Nothing Then
                wicCategory = CType(SelectedWicCategoryValue.CategoryCode, String)
                ' Infant and child codes are not sent to the query. The rows are filtered by the
                ' code at the end instead. Example: choosing "I" queries with no category and
                ' keeps only rows whose WicCategory is "I".
                If wicCategory = "I" Or wicCategory = "C" Then
                    selectWicCategory = String.Empty
                Else
                    selectWicCategory = wicCategory
                End If

            End If
            ' Uses the ID of the selection for the active scope and the matching LocationContext
            ' value as a Short. If no scope flag is set, both stay at their default of 0.
            If IsLocationStateWide = True Then
                vendorId = SelectedStateAgency.ID
                locationId = CType(LocationContext.StateWide, Short)
            ElseIf IsLocationLocalAgency = True Then
                vendorId = SelectedLocalAgency.ID
                locationId = CType(LocationContext.LocalAgency, Short)
            ElseIf IsLocationClinic = True Then
                vendorId = SelectedClinic.ID
                locationId = CType(LocationContext.Clinic, Short)
            End If
            'Get reuslt if IsParticipant checked only and MedicaidNumber is not null, ignoring SSN
            Dim searchByParticipantMedicaidNbr As Boolean = (IsParticipant AndAlso
                                                        Not String.IsNullOrEmpty(MedicaidNumber) AndAlso
                                                        String.IsNullOrEmpty(FirstName) AndAlso
                                                        String.IsNullOrEmpty(LastName) AndAlso
                                                         String.IsNullOrEmpty(MiddleName) AndAlso
                                                        Not DateOfBirth.HasValue AndAlso
                                                        String.IsNullOrEmpty(ParticipantID) AndAlso
                                                        String.IsNullOrEmpty(TelephoneNumber) AndAlso
                                                        String.IsNullOrEmpty(AliasName) AndAlso
                                                        String.IsNullOrEmpty(FamilyWicID) AndAlso
                                                        String.IsNullOrEmpty(SSN))

            Dim lstFSResults As IList(Of FamilySearch_Result)

            ' When the Medicaid-only flag holds, the parent, caretaker and proxy roles are sent as
            ' False, so only participants are searched. The flag requires every other listed
            ' criterion, SSN included, to be empty; the EBT card number is not part of that check.
            lstFSResults = FamilySearch_Result.GetSearchResults(
                                IsParentorGuardian And Not searchByParticipantMedicaidNbr,
                                IsParticipant,
                                IsCaretaker And Not searchByParticipantMedicaidNbr,
                                IsProxy And Not searchByParticipantMedicaidNbr,
                                FirstName,
                                IsFirstNameExact,
                                LastName,
                                IsLastNameExact,
                                MiddleName,
                                DateOfBirth,
                                IsDateOfBirthExact,
                                ParticipantID,
                                selectWicCategory,
                                TelephoneNumber,
                                AliasName,
                                FamilyWicID,
                                SSN,
                                MedicaidNumber,
                                locationId,
                                vendorId,
                                IsOnlineApplicantSearch,
                                EBTCardNumber,
                                ShowActive)

            ' The local filter matches rows on the exact uppercase codes "I" and "C".
            If wicCategory = "I" Then
                Return lstFSResults.Where(Function(_Item) _Item.WicCategory = "I").ToList()
            ElseIf wicCategory = "C" Then
                Return lstFSResults.Where(Function(_Item) _Item.WicCategory = "C").ToList()
            Else
                Return lstFSResults
            End If

        Catch ex As Exception
            ' Every exception propagates to the caller; OnThreadedSearch does not catch it.
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Each case clears its own key before it checks, so repeated assignments never stack errors.
    ''' Only the names listed here are validated; any other name does nothing.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        Dim Message As String
        Select Case propertyName
            Case "SSN"
                ClearValidationErrors("SSN")
                Dim searchable As Boolean

                ' ValidateSSN returns through searchable whether the value was usable for search.
                ' That chooses between the format message and the general invalid message.
                If Framework.Formatting.US.ValidateSSN(m_SSN, searchable) = False Then
                    If (searchable = True) Then
                        AddValidationError("SSN", StringTable.ValidationErrorMessages.SSN.InvalidFormat, MessageType.Erratum)
                    Else
                        AddValidationError("SSN", StringTable.ValidationErrorMessages.SSN.Invalid, MessageType.Erratum)
                    End If
                End If
            Case "TelephoneNumber"
                ClearValidationErrors("TelephoneNumber")
                ' Only non-empty numbers shorter than 10 characters are rejected. Empty is
                ' allowed, and no upper limit or digit check is applied here.
                If Not (String.IsNullOrEmpty(m_TelephoneNumber)) AndAlso m_TelephoneNumber.Length < 10 Then
                    AddValidationError("TelephoneNumber", StringTable.ValidationErrorMessages.PhoneNumber.LengthFormat, MessageType.Erratum)
                End If

            Case "SelectedLocalAgency"
                ClearValidationErrors("SelectedLocalAgency")
                If (SelectedLocalAgency Is Nothing) Then
                    AddValidationError("SelectedLocalAgency", StringTable.FamilySearch.ValidationErrorMessages.SelectedLocalAgency, MessageType.Erratum)
                End If

            Case "SelectedStateAgency"
                ClearValidationErrors("SelectedStateAgency")
                If (SelectedStateAgency Is Nothing) Then
                    AddValidationError("SelectedStateAgency", StringTable.FamilySearch.ValidationErrorMessages.SelectedStateAgency, MessageType.Erratum)
                End If

            Case "SelectedClinic"
                ClearValidationErrors("SelectedClinic")
                If (SelectedClinic Is Nothing) Then
                    AddValidationError("SelectedClinic", StringTable.FamilySearch.ValidationErrorMessages.SelectedClinic, MessageType.Erratum)
                End If

            Case "DateOfBirth"
                Message = Nothing

                ClearValidationErrors("DateOfBirth")

                ' Validations.ValidateDate provides the message text. The caller guarantees a
                ' value is present before reaching this case.
                If Not (Validations.ValidateDate(m_DateOfBirth.Value, Message)) Then
                    AddValidationError(propertyName, Message, MessageType.Erratum)
                End If
        End Select
    End Sub

    Private Sub GetMedicaidMaxLength()
        StartAsynchronousTasksWithCallBack(New Action() {Sub()
                                                             ' 138 is the WICElementThresholdID of the "Medicaid Number Length" Threshold
                                                             m_MedicaidNumberMaxLength = Convert.ToInt32(WICElementThreshold.WICElementThresholds.Where(Function(_Item) _Item.ID = 138).Single().Value)
                                                         End Sub},
                                           Sub()
                                               RaisePropertyChanged("MedicaidNumberMaxLength")
                                           End Sub)
    End Sub

    ''' <summary>
    ''' Reassigns each field through its own setter when that property has never been validated,
    ''' which triggers Validate. Example: an SSN never touched is checked now. All three location
    ''' selections are included, whichever scope is active.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        If HasBeenValidated("SSN") = False Then SSN = m_SSN
        If HasBeenValidated("TelephoneNumber") = False Then TelephoneNumber = m_TelephoneNumber
        If HasBeenValidated("SelectedLocalAgency") = False Then SelectedLocalAgency = m_SelectedLocalAgency
        If HasBeenValidated("SelectedStateAgency") = False Then SelectedStateAgency = m_SelectedStateAgency
        If HasBeenValidated("SelectedClinic") = False Then SelectedClinic = m_SelectedClinic
        If HasBeenValidated("DateOfBirth") = False Then DateOfBirth = m_DateOfBirth
    End Sub

    ''' <summary>
    ''' Shared, so it depends only on access and the current clinic. It is used after each search to
    ''' set CanCreateFamily.
    ''' </summary>
    Public Shared Function CanCreateNewFamily() As Boolean
        'The New family button needs to be hidden if the browse and search page displays inactive clinics
        'we are hiding the create family function call for the same reason
        Dim HasAccess As Boolean = SecurityManager.HasAccess(10000, True)
        Dim IsFamilyInActiveClinic As Boolean
        ' With no current clinic the inactive flag keeps its default of False, and the result
        ' depends on access alone.
        If Model.Clinic.Current IsNot Nothing Then
            IsFamilyInActiveClinic = Model.Clinic.Current.IsInactive
        End If
        Return HasAccess And Not IsFamilyInActiveClinic
    End Function

End Class
