' Backs a search screen for inventory order and transfer requests. The user picks a destination
' and a source location (clinic, local agency, state agency, or broader choices), a request status
' and a product type, and the search command loads matching requests into SearchResults. For each
' side, radio-style flag properties keep one location kind active by clearing their siblings,
' refill the shared agency and clinic lists from the logged-in user and pick the first entry.
' OnSearch hands OnThreadedSearch to StartAsynchronousTasks, which turns the selections into
' warehouse IDs and calls the model search. The three location lists are Shared, so every instance
' reads and overwrites the same lists.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Presentation.Events


Public Class SearchInventoryRequests
    Inherits ViewModelBase

    ''' <summary>
    ''' Initialize runs with ClearSearchResults False, so the result list starts empty, the criteria
    ''' panel is expanded and the default clinics are picked.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' When the flag is True, Initialize first sets SearchResults to Nothing and then replaces it
    ''' with an empty collection, raising change notification for both steps.
    ''' </summary>
    Public Sub New(ClearSearchResults As Boolean)
        Initialize(ClearSearchResults)
    End Sub

#Region "Commands"
    ''' <summary>
    ''' Each command getter builds a new RelayCommand on every read. The second lambda gates
    ''' execution on SecurityManager.HasAccess for the named action; commands built without one,
    ''' such as Cancel, Clear and PageLoad, pass no access check here.
    ''' </summary>
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch, Function() SecurityManager.HasAccess(InventoryFormAction.ClinicOrderRequestSearch))
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property OpenRequestCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenRequest, Function() SecurityManager.HasAccess(InventoryFormAction.ClinicOrderRequestCreate))
        End Get
    End Property

    Public ReadOnly Property InventorySearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnInventorySearchCommand, Function() SecurityManager.HasAccess(InventoryFormAction.ClinicProductInventorySearch))
        End Get
    End Property

    Public ReadOnly Property ProductSearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnProductSearchCommand, Function() SecurityManager.HasAccess(InventoryFormAction.ProductSearch))
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearCommand)
        End Get
    End Property

    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' These lists are shared across all instances of this view model.
    ''' GetAllClinicWorkLocationForUser fills them and the location flag setters overwrite them, so
    ''' toggling a flag on one instance changes the list another instance returns.
    ''' </summary>
    Private Shared m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private Shared m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private Shared m_AllClinicsForUser As List(Of ClinicVM)

    ''' <summary>
    ''' The first read loads all three shared lists while the state list is still Nothing.
    ''' LocalAgencies and Clinics make no such check and return whatever the shared fields hold.
    ''' </summary>
    Public ReadOnly Property StateAgencies As List(Of StateAgencyVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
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

    Private m_LocalAgencies As List(Of LocalAgencyVM)
    Private m_Clinics As List(Of ClinicVM)

    Private m_SelectedToStateAgency As StateAgencyVM
    Private m_SelectedToLocalAgency As LocalAgencyVM
    Private m_SelectedToClinic As ClinicVM

    ''' <summary>
    ''' Destination selections are kept exclusive. Setting any one clears the other two backing
    ''' fields directly, and no PropertyChanged is raised for the cleared ones.
    ''' </summary>
    Public Property SelectedToStateAgency As StateAgencyVM
        Get
            Return m_SelectedToStateAgency
        End Get
        Set(value As StateAgencyVM)
            m_SelectedToStateAgency = value
            RaisePropertyChanged(NameOf(SelectedToStateAgency))
            m_SelectedToLocalAgency = Nothing
            m_SelectedToClinic = Nothing
        End Set
    End Property

    Public Property SelectedToLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedToLocalAgency
        End Get
        Set(value As LocalAgencyVM)
            m_SelectedToLocalAgency = value
            RaisePropertyChanged(NameOf(SelectedToLocalAgency))
            m_SelectedToStateAgency = Nothing
            m_SelectedToClinic = Nothing
        End Set
    End Property

    Public Property SelectedToClinic As ClinicVM
        Get
            Return m_SelectedToClinic
        End Get
        Set(value As ClinicVM)
            m_SelectedToClinic = value
            RaisePropertyChanged(NameOf(SelectedToClinic))
            m_SelectedToLocalAgency = Nothing
            m_SelectedToStateAgency = Nothing
        End Set
    End Property

    Private m_IsToLocationAll As Boolean
    Private m_IsToLocationState As Boolean = False
    Private m_IsToLocationLocalAgency As Boolean = False
    Private m_IsToLocationClinic As Boolean = True
    ''' <summary>
    ''' Sets both the All and the State flags to the value, so on True it runs the same branch as
    ''' IsToLocationState. That branch clears the clinic and local-agency flags, refills the state
    ''' list and selects its first entry, and SelectedToStateAgency then clears the other
    ''' destination selections. On False only these two flags drop and the others keep their values.
    ''' </summary>
    Public Property IsToLocationAll As Boolean
        Get
            Return m_IsToLocationAll
        End Get
        Set(value As Boolean)
            m_IsToLocationAll = value
            m_IsToLocationState = value
            If IsToLocationState Then
                m_IsToLocationClinic = False
                m_IsToLocationLocalAgency = False
                ' FirstOrDefault yields Nothing when the user has no state agencies, which leaves
                ' no destination selected. OnThreadedSearch then sends a destination ID of 0.
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedToStateAgency = m_AllStateAgenciesForUser.FirstOrDefault
                ClearValidationErrors(NameOf(SelectedToClinic))
                ClearValidationErrors(NameOf(SelectedToLocalAgency))
            End If
            RaisePropertyChanged(NameOf(IsToLocationClinic), NameOf(IsToLocationLocalAgency), NameOf(IsToLocationState), NameOf(IsToLocationAll))
        End Set
    End Property

    ''' <summary>
    ''' On True, turns off the clinic and local-agency flags, refills the shared state list and
    ''' selects its first entry; m_IsToLocationAll is left as it is. On False nothing else changes.
    ''' </summary>
    Public Property IsToLocationState As Boolean
        Get
            Return m_IsToLocationState
        End Get
        Set(value As Boolean)
            m_IsToLocationState = value
            If IsToLocationState Then
                m_IsToLocationClinic = False
                m_IsToLocationLocalAgency = False
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedToStateAgency = m_AllStateAgenciesForUser.FirstOrDefault
                ClearValidationErrors(NameOf(SelectedToClinic))
                ClearValidationErrors(NameOf(SelectedToLocalAgency))
            End If
            RaisePropertyChanged(NameOf(IsToLocationClinic), NameOf(IsToLocationLocalAgency), NameOf(IsToLocationState), NameOf(IsToLocationAll))
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern for local agencies. On True it clears the clinic and state flags,
    ''' refills the shared local-agency list, selects its first entry and clears errors left on the
    ''' other two selections.
    ''' </summary>
    Public Property IsToLocationLocalAgency As Boolean
        Get
            Return m_IsToLocationLocalAgency
        End Get
        Set(value As Boolean)
            m_IsToLocationLocalAgency = value
            If m_IsToLocationLocalAgency Then
                m_IsToLocationClinic = False
                m_IsToLocationState = False
                m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
                SelectedToLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault
                ClearValidationErrors(NameOf(SelectedToClinic))
                ClearValidationErrors(NameOf(SelectedToStateAgency))
            End If
            RaisePropertyChanged(NameOf(IsToLocationClinic), NameOf(IsToLocationLocalAgency), NameOf(IsToLocationState), NameOf(IsToLocationAll))
        End Set
    End Property

    ''' <summary>
    ''' On True, refills the shared clinic list and selects its first clinic, which replaces any
    ''' default set by SelectDefaultChoices, such as the current clinic. Errors on all three
    ''' destination selections are cleared, including the clinic selection that was just set.
    ''' </summary>
    Public Property IsToLocationClinic As Boolean
        Get
            Return m_IsToLocationClinic
        End Get
        Set(value As Boolean)
            m_IsToLocationClinic = value
            If m_IsToLocationClinic Then
                m_IsToLocationLocalAgency = False
                m_IsToLocationState = False
                m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
                SelectedToClinic = m_AllClinicsForUser.FirstOrDefault()
                ClearValidationErrors(NameOf(SelectedToClinic))
                ClearValidationErrors(NameOf(SelectedToLocalAgency))
                ClearValidationErrors(NameOf(SelectedToStateAgency))
            End If
            RaisePropertyChanged(NameOf(IsToLocationClinic), NameOf(IsToLocationLocalAgency), NameOf(IsToLocationState), NameOf(IsToLocationAll))
        End Set
    End Property

    Private m_SelectedFromStateAgency As StateAgencyVM
    Private m_SelectedFromLocalAgency As LocalAgencyVM
    Private m_SelectedFromClinic As ClinicVM
    Private m_IsFromLocationState As Boolean = False
    Private m_IsFromLocationLocalAgency As Boolean = False
    Private m_IsFromLocationClinic As Boolean = True
    Private m_IsFromLocationAll As Boolean = True
    Private m_IsFromLocationOrder As Boolean = False

    ''' <summary>
    ''' Source selections follow the same exclusive rule as the destination ones: each setter clears
    ''' the other two backing fields without notifying.
    ''' </summary>
    Public Property SelectedFromStateAgency As StateAgencyVM
        Get
            Return m_SelectedFromStateAgency
        End Get
        Set(value As StateAgencyVM)
            m_SelectedFromStateAgency = value
            RaisePropertyChanged(NameOf(SelectedFromStateAgency))
            m_SelectedFromLocalAgency = Nothing
            m_SelectedFromClinic = Nothing
        End Set
    End Property

    Public Property SelectedFromLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedFromLocalAgency
        End Get
        Set(value As LocalAgencyVM)
            m_SelectedFromLocalAgency = value
            RaisePropertyChanged(NameOf(SelectedFromLocalAgency))
            m_SelectedFromStateAgency = Nothing
            m_SelectedFromClinic = Nothing
        End Set
    End Property

    Public Property SelectedFromClinic As ClinicVM
        Get
            Return m_SelectedFromClinic
        End Get
        Set(value As ClinicVM)
            m_SelectedFromClinic = value
            RaisePropertyChanged(NameOf(SelectedFromClinic))
            m_SelectedFromLocalAgency = Nothing
            m_SelectedFromStateAgency = Nothing
        End Set
    End Property

    ''' <summary>
    ''' On True, clears the clinic, local-agency and Order flags (but not m_IsFromLocationAll),
    ''' refills the shared state list and selects its first entry.
    ''' </summary>
    Public Property IsFromLocationState As Boolean
        Get
            Return m_IsFromLocationState
        End Get
        Set(value As Boolean)
            m_IsFromLocationState = value
            If IsFromLocationState Then
                m_IsFromLocationClinic = False
                m_IsFromLocationLocalAgency = False
                m_IsFromLocationOrder = False
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedFromStateAgency = m_AllStateAgenciesForUser.FirstOrDefault()
                ClearValidationErrors(NameOf(SelectedFromClinic))
                ClearValidationErrors(NameOf(SelectedFromLocalAgency))
            End If
            RaisePropertyChanged(NameOf(IsFromLocationClinic), NameOf(IsFromLocationLocalAgency), NameOf(IsFromLocationState))
            RaisePropertyChanged(NameOf(IsFromLocationState))
        End Set
    End Property

    ''' <summary>
    ''' On True, clears the clinic, state and Order flags, refills the shared local-agency list and
    ''' selects its first entry, which clears the other two source selections.
    ''' </summary>
    Public Property IsFromLocationLocalAgency As Boolean
        Get
            Return m_IsFromLocationLocalAgency
        End Get
        Set(value As Boolean)
            m_IsFromLocationLocalAgency = value
            If m_IsFromLocationLocalAgency Then
                m_IsFromLocationClinic = False
                m_IsFromLocationState = False
                m_IsFromLocationOrder = False
                m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
                SelectedFromLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault()
                ClearValidationErrors(NameOf(SelectedFromClinic))
                ClearValidationErrors(NameOf(SelectedFromStateAgency))
            End If
            RaisePropertyChanged(NameOf(IsFromLocationClinic), NameOf(IsFromLocationLocalAgency), NameOf(IsFromLocationState))
        End Set
    End Property

    ''' <summary>
    ''' On True, clears every other source flag except m_IsFromLocationAll and selects the first
    ''' clinic of the refilled shared list.
    ''' </summary>
    Public Property IsFromLocationClinic As Boolean
        Get
            Return m_IsFromLocationClinic
        End Get
        Set(value As Boolean)
            m_IsFromLocationClinic = value
            If m_IsFromLocationClinic Then
                m_IsFromLocationLocalAgency = False
                m_IsFromLocationState = False
                m_IsFromLocationOrder = False
                m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
                SelectedFromClinic = m_AllClinicsForUser.FirstOrDefault()
                ClearValidationErrors(NameOf(SelectedFromClinic))
                ClearValidationErrors(NameOf(SelectedFromLocalAgency))
                ClearValidationErrors(NameOf(SelectedFromStateAgency))
            End If
            RaisePropertyChanged(NameOf(IsFromLocationClinic), NameOf(IsFromLocationLocalAgency), "IsFromLocationStateWide", NameOf(IsFromLocationOrder))
        End Set
    End Property

    ''' <summary>
    ''' All means no source filter. On True it clears every other source flag, so none of
    ''' OnThreadedSearch's source branches match and the source warehouse ID sent is 0. Selections
    ''' are kept, but switching later to a specific kind selects that list's first entry anyway.
    ''' </summary>
    Public Property IsFromLocationAll As Boolean
        Get
            Return m_IsFromLocationAll
        End Get
        Set(value As Boolean)
            m_IsFromLocationAll = value
            If m_IsFromLocationAll Then
                m_IsFromLocationLocalAgency = False
                m_IsFromLocationState = False
                m_IsFromLocationOrder = False
                m_IsFromLocationClinic = False
                ClearValidationErrors(NameOf(SelectedFromClinic))
                ClearValidationErrors(NameOf(SelectedFromLocalAgency))
                ClearValidationErrors(NameOf(SelectedFromStateAgency))
            End If
            RaisePropertyChanged(NameOf(IsFromLocationClinic), NameOf(IsFromLocationLocalAgency), "IsFromLocationStateWide", NameOf(IsFromLocationAll), NameOf(IsFromLocationOrder))
        End Set
    End Property

    ''' <summary>
    ''' Order limits results to requests without a source warehouse. On True it clears the clinic,
    ''' local and state flags and the clinic and local selections, so the search runs with source ID
    ''' 0. OnThreadedSearch then keeps only results whose request has no FromWarehouse.
    ''' </summary>
    Public Property IsFromLocationOrder As Boolean
        Get
            Return m_IsFromLocationOrder
        End Get
        Set(value As Boolean)
            m_IsFromLocationOrder = value
            If m_IsFromLocationOrder Then
                m_IsFromLocationLocalAgency = False
                m_IsFromLocationState = False
                m_IsFromLocationClinic = False
                m_SelectedFromLocalAgency = Nothing
                m_SelectedFromClinic = Nothing
            End If
            RaisePropertyChanged(NameOf(IsFromLocationClinic), NameOf(IsFromLocationLocalAgency), "IsFromLocationStateWide", NameOf(IsFromLocationAll), NameOf(IsFromLocationOrder))
        End Set
    End Property

    Private m_SearchResults As ObservableCollection(Of InventoryTransferRequestResult)
    Public Property SearchResults As ObservableCollection(Of InventoryTransferRequestResult)
        Get
            Return m_SearchResults
        End Get
        Set(value As ObservableCollection(Of InventoryTransferRequestResult))
            m_SearchResults = value
            RaisePropertyChanged(NameOf(SearchResults))
        End Set
    End Property

    Private m_SelectedInventoryTransferRequestResult As InventoryTransferRequestResult
    Public Property SelectedInventoryTransferRequestResult As InventoryTransferRequestResult
        Get
            Return m_SelectedInventoryTransferRequestResult
        End Get
        Set(value As InventoryTransferRequestResult)
            m_SelectedInventoryTransferRequestResult = value
            RaisePropertyChanged(NameOf(SelectedInventoryTransferRequestResult))
        End Set
    End Property

    Private m_IsSearchCriteriaExpanded As Boolean
    Public Property IsSearchCriteriaExpanded As Boolean
        Get
            Return m_IsSearchCriteriaExpanded
        End Get
        Set(value As Boolean)
            m_IsSearchCriteriaExpanded = value
            RaisePropertyChanged(NameOf(IsSearchCriteriaExpanded))
        End Set
    End Property

    Private m_InventoryTransferRequestStatuses As List(Of InventoryTransferRequestStatus)
    ''' <summary>
    ''' The list is built once and cached per instance, and an empty cached list is rebuilt on the
    ''' next read.
    ''' </summary>
    Public ReadOnly Property InventoryTransferRequestStatuses As List(Of InventoryTransferRequestStatus)
        Get
            If m_InventoryTransferRequestStatuses Is Nothing OrElse m_InventoryTransferRequestStatuses.Count = 0 Then
                ' Tormevo.Model.InventoryTransferRequestStatus is the enum; the unqualified
                ' name is the list item type built from an ID and a display name. The cast to
                ' Integer() holds only while the enum's underlying type is Integer.
                Dim statusValues As Integer() = CType(System.Enum.GetValues(GetType(Tormevo.Model.InventoryTransferRequestStatus)), Integer())
                m_InventoryTransferRequestStatuses = New List(Of InventoryTransferRequestStatus)

                ' Walks the enum values from last to first and inserts each one at the front, so
                ' the list ends up in the enum's order. Example: values 1, 2, 3 give [3], then [2,
                ' 3], then [1, 2, 3]. A name already in the list is skipped, so for duplicate
                ' display names the later value wins. "Request New" is never offered as a filter.
                For index = statusValues.Count - 1 To 0 Step -1
                    Dim statusVal As InventoryTransferRequestStatus = New InventoryTransferRequestStatus(statusValues(index), CType(statusValues(index), Tormevo.Model.InventoryTransferRequestStatus).StringValue)
                    If m_InventoryTransferRequestStatuses.Where(Function(_e) _e.Name = statusVal.Name).Count = 0 Then
                        If statusVal.Name <> "Request New" Then
                            m_InventoryTransferRequestStatuses.Insert(0, statusVal)
                        End If
                    End If
                Next
            End If
            Return m_InventoryTransferRequestStatuses
        End Get
    End Property

    Private m_SelectedInventoryTransferRequestStatus As InventoryTransferRequestStatus
    Public Property SelectedInventoryTransferRequestStatus As InventoryTransferRequestStatus
        Get
            Return m_SelectedInventoryTransferRequestStatus
        End Get
        Set(value As InventoryTransferRequestStatus)
            m_SelectedInventoryTransferRequestStatus = value
            RaisePropertyChanged(NameOf(SelectedInventoryTransferRequestStatus))
        End Set
    End Property
    Private m_SelectedInventoryTransferProductStatus As InventoryTransferRequestProductType
    Public Property SelectedInventoryTransferProductType As InventoryTransferRequestProductType
        Get
            Return m_SelectedInventoryTransferProductStatus
        End Get
        Set(value As InventoryTransferRequestProductType)
            m_SelectedInventoryTransferProductStatus = value
            RaisePropertyChanged(NameOf(SelectedInventoryTransferProductType))
        End Set
    End Property
    Private m_IsBreastPump As Boolean
    Public Property IsBreastPump As Boolean
        Get
            Return m_IsBreastPump
        End Get
        Set(value As Boolean)
            m_IsBreastPump = value
        End Set
    End Property
    Private m_IsBreastPumpSupplies As Boolean
    Public Property IsBreastPumpSupplies As Boolean
        Get
            Return m_IsBreastPumpSupplies
        End Get
        Set(value As Boolean)
            m_IsBreastPumpSupplies = value
        End Set
    End Property

    Private m_AllProductTypes As List(Of ProductTypeVM)
    ''' <summary>
    ''' Loaded on first read from ProductType.GetProductTypesByStatus(False), wrapped in
    ''' ProductTypeVM and cached per instance. The setter replaces the cache without notification.
    ''' </summary>
    Public Property ALLProductTypes As List(Of ProductTypeVM)
        Get
            If m_AllProductTypes Is Nothing Then
                m_AllProductTypes = ProductType.GetProductTypesByStatus(False).ConvertAll(Function(x) New ProductTypeVM(x)).ToList
            End If
            Return m_AllProductTypes
        End Get
        Set(value As List(Of ProductTypeVM))
            m_AllProductTypes = value
        End Set
    End Property

    Private m_IsSerialized As Boolean = True
    ''' <summary>
    ''' IsSerialized and NotIsSerialized act as two checkboxes. Any write to IsSerialized, whatever
    ''' the value, drops a selected type that is not serialized; NotIsSerialized likewise drops a
    ''' serialized one.
    ''' </summary>
    Public Property IsSerialized As Boolean
        Get
            Return m_IsSerialized
        End Get
        Set(value As Boolean)
            m_IsSerialized = value
            If m_SelectedProductType IsNot Nothing Then
                If Not m_SelectedProductType.IsSerialized Then
                    m_SelectedProductType = Nothing
                End If
            End If
            ' Example: IsSerialized True and NotIsSerialized True give True, and either one False
            ' gives False. Raising IsBothSearchType makes bindings read its getter, which clears
            ' the selection when the value is True.
            m_IsBothSearchType = (m_NotIsSerialized AndAlso m_IsSerialized)
            RaisePropertyChanged(NameOf(IsSerialized), NameOf(NotIsSerialized), NameOf(IsBothSearchType), NameOf(SelectedProductType))
        End Set
    End Property

    Private m_NotIsSerialized As Boolean = False
    Public Property NotIsSerialized As Boolean
        Get
            Return m_NotIsSerialized
        End Get
        Set(value As Boolean)
            m_NotIsSerialized = value
            If m_SelectedProductType IsNot Nothing Then
                If m_SelectedProductType.IsSerialized Then
                    m_SelectedProductType = Nothing
                End If
            End If
            m_IsBothSearchType = (m_NotIsSerialized AndAlso m_IsSerialized)
            RaisePropertyChanged(NameOf(NotIsSerialized), NameOf(IsSerialized), NameOf(IsBothSearchType), NameOf(SelectedProductType))
        End Set
    End Property

    Private m_IsBothSearchType As Boolean = True
    ''' <summary>
    ''' The getter has a side effect. When both kinds are ticked it clears the selected product type
    ''' and notifies, so any read, including one by a binding, removes the selection.
    ''' </summary>
    Public ReadOnly Property IsBothSearchType As Boolean
        Get
            If m_IsBothSearchType Then
                m_SelectedProductType = Nothing
                RaisePropertyChanged(NameOf(SelectedProductType))
            End If
            Return m_IsBothSearchType
        End Get
    End Property

    Private m_SelectedProductType As ProductTypeVM
    ''' <summary>
    ''' Choosing a type forces the checkboxes to match it: a serialized type sets IsSerialized only
    ''' and a non-serialized type sets NotIsSerialized only. IsBothSearchType becomes False, so its
    ''' getter won't clear the new selection. Setting Nothing leaves the flags unchanged, and
    ''' OnThreadedSearch passes only this selection's ID as the product filter.
    ''' </summary>
    Public Property SelectedProductType As ProductTypeVM
        Get
            Return m_SelectedProductType
        End Get
        Set(value As ProductTypeVM)
            m_SelectedProductType = value
            If m_SelectedProductType IsNot Nothing Then
                If m_SelectedProductType.IsSerialized Then
                    m_IsSerialized = True
                    m_NotIsSerialized = False
                    m_IsBothSearchType = False
                Else
                    m_NotIsSerialized = True
                    m_IsSerialized = False
                    m_IsBothSearchType = False
                End If
            End If
            RaisePropertyChanged(NameOf(SelectedProductType), NameOf(NotIsSerialized), NameOf(IsSerialized), NameOf(IsBothSearchType))
        End Set
    End Property

    Private m_SelectedInventoryTransferRequestProductType As InventoryTransferRequestProductType
    Public Property SelectedInventoryTransferRequestProductType As InventoryTransferRequestProductType
        Get
            Return m_SelectedInventoryTransferRequestProductType
        End Get
        Set(value As InventoryTransferRequestProductType)
            m_SelectedInventoryTransferRequestProductType = value
            RaisePropertyChanged(NameOf(SelectedInventoryTransferRequestProductType))
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' The order or transfer view opened from a result sets this through its SetReRunSearchFlag
    ''' event. OnPageLoad consumes it to refresh the results once when this page is shown again.
    ''' </summary>
    Private m_ReRunSearchFlag As Boolean = False

    ''' <summary>
    ''' Order matters here: the shared lists must be loaded before SelectDefaultChoices runs. That
    ''' method reads m_AllClinicsForUser.Count when there is no current clinic, and that read throws
    ''' on Nothing.
    ''' </summary>
    Private Sub Initialize(Optional ClearSearchResults As Boolean = False)
        If ClearSearchResults Then
            SearchResults = Nothing
        End If

        IsSearchCriteriaExpanded = True

        ' An empty or missing result collection is replaced by a fresh empty one, so bindings see
        ' a collection here; a non-empty collection is kept.
        If SearchResults Is Nothing OrElse Not SearchResults.Any Then
            SearchResults = New ObservableCollection(Of InventoryTransferRequestResult)
        End If

        ' Only the state list is checked. When it already has entries, the local-agency and clinic
        ' lists are left as they are, even if a flag setter last refilled them.
        If m_AllStateAgenciesForUser Is Nothing OrElse m_AllStateAgenciesForUser.Count = 0 Then
            GetAllClinicWorkLocationForUser()
        End If

        SelectDefaultChoices()
        HelpLink = Help.Search_Orders_and_Transfer_Requests

    End Sub

    ''' <summary>
    ''' Refills all three shared lists from the logged-in user's state agencies, local agencies and
    ''' clinics.
    ''' </summary>
    Private Sub GetAllClinicWorkLocationForUser()
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
        m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
    End Sub

    ''' <summary>
    ''' Writes the backing fields directly, so no PropertyChanged is raised and the sibling
    ''' selections are not cleared. A current clinic becomes a fresh ClinicVM for both sides;
    ''' otherwise both sides take the first clinic in the shared list, or Nothing when that list is
    ''' empty.
    ''' </summary>
    Public Sub SelectDefaultChoices()
        Dim currClinic = Tormevo.Model.Clinic.Current
        'Set Default to selected clinic.
        If currClinic IsNot Nothing Then
            m_SelectedToClinic = New ClinicVM(currClinic)
            m_SelectedFromClinic = New ClinicVM(currClinic)
        Else
            ' Set Default As first from clinic list
            m_SelectedToClinic = If(m_AllClinicsForUser.Count > 0, m_AllClinicsForUser.FirstOrDefault(), Nothing)
            m_SelectedFromClinic = If(m_AllClinicsForUser.Count > 0, m_AllClinicsForUser.FirstOrDefault(), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each converter wraps every model item in its view model, keeping the input order. An empty
    ''' input gives an empty list, and a Nothing input throws in the For Each.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        Dim listAs As New List(Of StateAgencyVM)
        For Each SA As StateAgency In StateAgencies
            Dim stateVM = New StateAgencyVM() With {.StateAgency = SA}
            listAs.Add(stateVM)
        Next
        Return listAs
    End Function

    Private Function ConvertToLocalAgencyVM(LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim listAs As New List(Of LocalAgencyVM)
        For Each LA As LocalAgency In LocalAgencies
            Dim localVM = New LocalAgencyVM
            localVM.LocalAgency = LA
            listAs.Add(localVM)
        Next
        Return listAs
    End Function

    Private Function ConvertToClinicVM(Clinics As IList(Of Tormevo.Model.Clinic)) As List(Of ClinicVM)
        Dim listAs As New List(Of ClinicVM)
        For Each C As Tormevo.Model.Clinic In Clinics
            Dim clinicItem = New ClinicVM
            clinicItem.Clinic = C
            listAs.Add(clinicItem)
        Next
        Return listAs
    End Function

    ''' <summary>
    ''' IsPageLoading is set before the work is handed off. OnThreadedSearch clears it at its end in
    ''' both the results and the no-results case.
    ''' </summary>
    Private Sub OnSearch(Parameter As Object)
        IsPageLoading = True

        StartAsynchronousTasks(New System.Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnThreadedSearch), Parameter))
    End Sub

    ''' <summary>
    ''' Status and product type IDs stay Nothing when nothing is selected, so those filters are
    ''' omitted from the model call.
    ''' </summary>
    Private Sub OnThreadedSearch(Parameter As Object)
        ' Search for requests according to user's filter
        Dim toLocationWarehouse As Warehouse = Nothing
        Dim fromLocationWareHouse As Warehouse = Nothing
        Dim statusId As Integer? = Nothing
        Dim productTypeId As Integer? = Nothing

        If SelectedInventoryTransferRequestStatus IsNot Nothing Then
            statusId = SelectedInventoryTransferRequestStatus.ID
        End If

        If SelectedProductType IsNot Nothing Then
            productTypeId = SelectedProductType.ID
        End If
        ' Each side checks clinic, then local agency, then state agency. A kind whose flag is set
        ' but whose selection is Nothing falls through, and with no match the warehouse stays
        ' Nothing. All, Order and a cleared form reach no branch.
        If IsToLocationClinic AndAlso SelectedToClinic IsNot Nothing Then
            toLocationWarehouse = Warehouse.GetWarehouseByClinicID(SelectedToClinic.ID)
        ElseIf IsToLocationLocalAgency AndAlso SelectedToLocalAgency IsNot Nothing Then
            toLocationWarehouse = Warehouse.GetWarehouseByLocalAgencyID(SelectedToLocalAgency.ID)
        ElseIf IsToLocationState AndAlso SelectedToStateAgency IsNot Nothing Then
            toLocationWarehouse = Warehouse.GetWarehouseByStateID(SelectedToStateAgency.ID)
        End If

        If IsFromLocationClinic AndAlso SelectedFromClinic IsNot Nothing Then
            fromLocationWareHouse = Warehouse.GetWarehouseByClinicID(SelectedFromClinic.ID)
        ElseIf IsFromLocationLocalAgency AndAlso SelectedFromLocalAgency IsNot Nothing Then
            fromLocationWareHouse = Warehouse.GetWarehouseByLocalAgencyID(SelectedFromLocalAgency.ID)
        ElseIf IsFromLocationState AndAlso SelectedFromStateAgency IsNot Nothing Then
            fromLocationWareHouse = Warehouse.GetWarehouseByStateID(SelectedFromStateAgency.ID)
        End If

        ' A missing warehouse becomes 0 rather than Nothing, so the model search receives 0 for an
        ' unfiltered side. For example, a clinic destination with a source of All sends (clinic
        ' warehouse ID, 0, ...).
        Dim toLocationWarehouseId As Integer? = If(toLocationWarehouse IsNot Nothing, toLocationWarehouse.ID, 0)
        Dim fromLocationWarehouseId As Integer? = If(fromLocationWareHouse IsNot Nothing, fromLocationWareHouse.ID, 0)

        Dim results As List(Of InventoryTransferRequestResult) = Model.InventoryTransferRequest.SearchInventoryTransferRequests(toLocationWarehouseId, fromLocationWarehouseId, statusId, Nothing, productTypeId)
        If results.Any Then
            ' The Order filter runs after the query. If it removes every row, SearchResults
            ' becomes an empty collection and no no-results message is posted.
            If IsFromLocationOrder Then
                results = results.Where(Function(x) x.InventoryTransferRequest.FromWarehouse Is Nothing).ToList()
            End If

            SearchResults = results.ToObservableCollection()
        Else
            ' With no rows, both the selection and the collection are set to Nothing, unlike
            ' Initialize, which keeps an empty collection.
            SelectedInventoryTransferRequestResult = Nothing
            SearchResults = Nothing
            PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
        End If
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Publishes a back-navigation event with no payload and leaves the search state as it is.
    ''' </summary>
    Private Sub OnCancel(value As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Needs a selected result, because reading its request throws when none is selected. Requests
    ''' whose FromWarehouseID is missing or 0 open as an order in OrderProduct, which gets the
    ''' request itself; others open in TransferProductItem by request ID. Either way this view
    ''' subscribes to the child's SetReRunSearchFlag before navigating.
    ''' </summary>
    Private Sub OnOpenRequest(value As Object)
        Dim request As Model.InventoryTransferRequest = Me.SelectedInventoryTransferRequestResult.InventoryTransferRequest
        If Not request.FromWarehouseID.HasValue OrElse request.FromWarehouseID.Value = 0 Then
            Dim vm As OrderProduct = New OrderProduct(request)
            AddHandler vm.SetReRunSearchFlag, AddressOf SetReRunSearchFlag
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "OrderProduct", .ViewModel = vm})
        Else
            Dim vm As TransferProductItem = New TransferProductItem(request.ID)
            AddHandler vm.SetReRunSearchFlag, AddressOf SetReRunSearchFlag
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "TransferProductItem", .ViewModel = vm})
        End If
    End Sub

    Private Sub SetReRunSearchFlag()
        m_ReRunSearchFlag = True
    End Sub

    ''' <summary>
    ''' Each navigation builds a new view model, so the target screen starts from its own defaults.
    ''' </summary>
    Private Sub OnProductSearchCommand(value As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "CreateAndMaintainInventoryProduct", .ViewModel = New CreateAndMaintainInventoryProduct()})
    End Sub

    Private Sub OnInventorySearchCommand(value As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "SearchProductInventory", .ViewModel = New SearchProductInventory()})
    End Sub

    ''' <summary>
    ''' Each setter runs with False, which only clears its own flag (IsToLocationAll also clears
    ''' State) and notifies. Selections stay set, but with every kind flag off OnThreadedSearch
    ''' ignores them and sends 0 for both sides. SelectedProductType = Nothing leaves the serialized
    ''' checkboxes as they were.
    ''' </summary>
    Private Sub OnClearCommand(value As Object)
        IsToLocationAll = False
        IsToLocationState = False
        IsToLocationLocalAgency = False
        IsToLocationClinic = False
        IsFromLocationAll = False
        IsFromLocationState = False
        IsFromLocationLocalAgency = False
        IsFromLocationClinic = False
        IsFromLocationOrder = False
        SelectedInventoryTransferRequestStatus = Nothing
        SelectedInventoryTransferRequestProductType = Nothing
        SelectedProductType = Nothing
    End Sub

    ''' <summary>
    ''' Reruns the search once after a child view raised its flag. The flag is reset right after
    ''' OnSearch hands off the work, so later page loads don't search again.
    ''' </summary>
    Private Sub OnPageLoad(e As Object)
        If m_ReRunSearchFlag Then
            OnSearch(New Object())
            m_ReRunSearchFlag = False
        End If
    End Sub

    Private Function Validate() As Boolean
        ClearAllValidationErrors()

        If ValidationErrors.Count = 0 Then
            IsValidationErrorSummaryVisible = False
            Return True
        Else
            IsValidationErrorSummaryVisible = True
            Return False
        End If
    End Function

#End Region

End Class
