' Backs the issued-formula search screen. The user picks one scope — all locations, statewide, a
' local agency or a clinic — through four flags whose setters turn the others off, reload the
' matching list from AppUser.LoggedInUser and preselect an entry. Each Selected* setter also
' clears the other two selections, so at most one location is chosen at a time. The location lists
' are Shared across instances. OnSearch validates, then hands OnThreadedSearch to
' StartAsynchronousTasks. That method turns the scope into at most one of three nullable IDs and
' fills IssuedFormulae from the model query.
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class IssuedFormula
    Inherits ViewModelBase


#Region "Member Variables and Properties"

    ''' <summary>
    ''' These three lists are Shared by every instance. GetAllClinicWorkLocationForUser fills all
    ''' three, and each IsLocation* setter overwrites the one list for its scope.
    ''' </summary>
    Private Shared m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private Shared m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private Shared m_AllClinicsForUser As List(Of ClinicVM)
    ''' <summary>
    ''' After any Selected* setter at most one of these is non-null. The setters clear the other two
    ''' fields directly, without raising change notifications for them.
    ''' </summary>
    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyVM
    Private m_SelectedClinic As ClinicVM

    Private m_IsAllLocation As Boolean
    Private m_IsLocationStateWide As Boolean
    Private m_IsLocationLocalAgency As Boolean
    Private m_IsLocationClinic As Boolean
    ''' <summary>
    ''' An auto-property with no notification. It is passed unchanged as the last argument of the
    ''' issued-formula query.
    ''' </summary>
    Public Property IsIncludeFormulaWareHouse As Boolean
    Private m_IssuedFormulae As ThreadSafeObservableCollection(Of FormulaIssued)
    ''' <summary>
    ''' An optional filter passed unchanged to the query. Validate does not check it, and its setter
    ''' raises no notification.
    ''' </summary>
    Private m_FamilyWICID As String = Nothing
    Private m_StartDate As Date
    Private m_EndDate As Date

    ''' <summary>
    ''' Loads all three Shared lists on first read if the state list is still Nothing. LocalAgencies
    ''' and Clinics have no such guard.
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

    ''' <summary>
    ''' Clearing the other selections last means the new value is already stored when
    ''' "SelectedStateAgency" is raised. The cleared properties send no notification of their own.
    ''' </summary>
    Public Property SelectedStateAgency As StateAgencyVM
        Set(value As StateAgencyVM)
            m_SelectedStateAgency = value
            RaisePropertyChanged("SelectedStateAgency")
            m_SelectedLocalAgency = Nothing
            m_SelectedClinic = Nothing
        End Set
        Get
            Return m_SelectedStateAgency
        End Get
    End Property

    Public Property SelectedLocalAgency As LocalAgencyVM
        Set(value As LocalAgencyVM)
            m_SelectedLocalAgency = value
            RaisePropertyChanged("SelectedLocalAgency")
            m_SelectedStateAgency = Nothing
            m_SelectedClinic = Nothing
        End Set
        Get
            Return m_SelectedLocalAgency
        End Get
    End Property

    Public Property SelectedClinic As ClinicVM
        Set(value As ClinicVM)
            m_SelectedClinic = value
            RaisePropertyChanged("SelectedClinic")
            m_SelectedLocalAgency = Nothing
            m_SelectedStateAgency = Nothing
        End Set
        Get
            Return m_SelectedClinic
        End Get
    End Property

    ''' <summary>
    ''' Setting False only stores the flag. Setting True clears the other flags and every selection,
    ''' so OnThreadedSearch sends no location ID at all.
    ''' </summary>
    Public Property IsAllLocation As Boolean
        Get
            Return m_IsAllLocation
        End Get
        Set(value As Boolean)
            m_IsAllLocation = value
            If m_IsAllLocation = True Then
                m_IsLocationStateWide = False
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False
                m_SelectedStateAgency = Nothing
                m_SelectedLocalAgency = Nothing
                m_SelectedClinic = Nothing
            End If

            RaisePropertyChanged("IsAllLocation", "IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide")
        End Set
    End Property

    Public Property IsLocationStateWide As Boolean
        Get
            Return m_IsLocationStateWide
        End Get
        Set(value As Boolean)
            m_IsLocationStateWide = value
            If m_IsLocationStateWide = True Then
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False
                m_IsAllLocation = False
                ' Rebuilds the Shared state list and selects its first entry through the property,
                ' which also clears the local agency and clinic selections. An empty list leaves
                ' the selection as Nothing.
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault()
                ' Clears errors that belong to the other scopes so stale messages from a previous
                ' scope do not stay on screen.
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
            End If
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "IsAllLocation")
        End Set
    End Property

    Public Property IsLocationLocalAgency As Boolean
        Get
            Return m_IsLocationLocalAgency
        End Get
        Set(value As Boolean)
            m_IsLocationLocalAgency = value
            If m_IsLocationLocalAgency = True Then
                m_IsLocationClinic = False
                m_IsLocationStateWide = False
                m_IsAllLocation = False
                m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
                ' Works like the statewide branch: the first local agency is selected through the
                ' property, which clears the state and clinic selections.
                SelectedLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault()
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedStateAgency")
            End If
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "IsAllLocation")
        End Set
    End Property

    Public Property IsLocationClinic As Boolean
        Get
            Return m_IsLocationClinic
        End Get
        Set(value As Boolean)
            m_IsLocationClinic = value

            If m_IsLocationClinic = True Then
                m_IsLocationLocalAgency = False
                m_IsLocationStateWide = False
                m_IsAllLocation = False
                m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
                ' ChooseDefaultLocation may select a local or state agency, which clears
                ' SelectedClinic. For example, if AppUser has only a SelectedLocalAgency, that
                ' agency is selected and SelectedClinic becomes Nothing. The next line then picks
                ' the first clinic, which clears the agency again. If the user has no clinics,
                ' SelectedClinic stays Nothing and Validate later reports ClinicRequired.
                ChooseDefaultLocation()
                If Me.SelectedClinic Is Nothing Then Me.SelectedClinic = m_AllClinicsForUser.FirstOrDefault()
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")
            End If
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "IsAllLocation")

        End Set
    End Property


    ''' <summary>
    ''' The setter raises "IssuedFormulae", and OnThreadedSearch also raises it explicitly after
    ''' assigning.
    ''' </summary>
    Public Property IssuedFormulae As ThreadSafeObservableCollection(Of FormulaIssued)
        Get
            Return m_IssuedFormulae
        End Get
        Set(value As ThreadSafeObservableCollection(Of FormulaIssued))
            m_IssuedFormulae = value
            RaisePropertyChanged("IssuedFormulae")
        End Set
    End Property
    Public Property FamilyWICID As String
        Get
            Return m_FamilyWICID
        End Get
        Set(value As String)
            m_FamilyWICID = value
        End Set
    End Property
    ''' <summary>
    ''' StartDate and EndDate raise no notifications. Initialize and OnThreadedSearch set them in
    ''' code.
    ''' </summary>
    Public Property StartDate() As Date
        Get
            Return Me.m_StartDate
        End Get
        Set(value As Date)
            Me.m_StartDate = value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            Return Me.m_EndDate
        End Get
        Set(value As Date)
            Me.m_EndDate = value
        End Set
    End Property

#End Region

#Region "Ctor"

    ''' <summary>
    ''' The flags are written directly to clinic scope first. Initialize then sets IsLocationClinic
    ''' through the property, which reloads the clinics and picks a default clinic.
    ''' </summary>
    Public Sub New()
        m_IsAllLocation = False
        m_IsLocationStateWide = False
        m_IsLocationLocalAgency = False
        m_IsLocationClinic = True
        Initialize()
    End Sub

#End Region

#Region "Commands"

#Region "Search"

    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

#End Region

#Region "Cancel"

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#End Region

#Region "Methods"

#Region "Initialize"

    Private Sub Initialize()
        ' The Shared lists are refilled only when the state list is null or empty. A later
        ' instance reuses lists an earlier one loaded.
        If m_AllStateAgenciesForUser Is Nothing OrElse
            m_AllStateAgenciesForUser.Count = 0 Then
            GetAllClinicWorkLocationForUser()
        End If

        ' The default location is chosen here and again inside the IsLocationClinic setter on the
        ' next line. The setter's pass is the one whose result stays.
        ChooseDefaultLocation()
        Me.IsLocationClinic = True
        Me.HelpLink = Help.Issued_Formula_Items
        ' The default search range runs from one month before today up to today.
        Me.StartDate = TormevoDate.Today.AddMonths(-1)
        Me.EndDate = TormevoDate.Today
    End Sub

#End Region

    Private Sub GetAllClinicWorkLocationForUser()
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
        m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
    End Sub

    Private Sub ChooseDefaultLocation()
        ' Priority order is clinic, then local agency, then state agency, then the first clinic in
        ' the list. SingleOrDefault yields Nothing if the AppUser location is missing from the
        ' user's list, and throws if two entries share that ID.
        If AppUser.SelectedClinicLocation IsNot Nothing Then
            Me.SelectedClinic = Me.Clinics.Where(Function(_Clinic) _Clinic.ID = AppUser.SelectedClinicLocation.ID).Select(Function(_Clinic) _Clinic).SingleOrDefault()
        ElseIf AppUser.SelectedLocalAgency IsNot Nothing Then
            Me.SelectedLocalAgency = Me.LocalAgencies.Where(Function(_Agency) _Agency.ID = AppUser.SelectedLocalAgency.ID).Select(Function(_Agency) _Agency).SingleOrDefault()
        ElseIf AppUser.SelectedStateAgency IsNot Nothing Then
            Me.SelectedStateAgency = Me.StateAgencies.Where(Function(_State) _State.ID = AppUser.SelectedStateAgency.ID).Select(Function(_State) _State).SingleOrDefault()
        Else
            Me.SelectedClinic = If(m_AllClinicsForUser.Count > 0, m_AllClinicsForUser.FirstOrDefault(), Nothing)
        End If
    End Sub

#Region "ICommand Implementation"

#Region "Search"

    Private Sub OnSearch(ByVal Param As Object)

        ' A failed validation returns before IsPageLoading is set, so no asynchronous work starts.
        If Not Validate() Then
            Exit Sub
        End If

        Me.IsPageLoading = True
        ' The Tuple pairs OnThreadedSearch with the command parameter for the base class to run.
        ' IsPageLoading stays True until OnThreadedSearch sets it back.
        Me.StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Param))
    End Sub

    ''' <summary>
    ''' Clears old errors, adds one per failed rule and returns IsValid. Date is a value type, so a
    ''' date counts as missing when it equals Nothing, the default Date value.
    ''' </summary>
    Public Function Validate() As Boolean

        ' Clear prior errors
        ClearAllValidationErrors()

        If IsNothing(Me.StartDate) OrElse Me.StartDate = Nothing Then
            AddValidationError("StartDate", StringTable.ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)
        End If

        If IsNothing(Me.EndDate) OrElse Me.EndDate = Nothing Then
            AddValidationError("EndDate", StringTable.ValidationErrorMessages.DateRanges.EndRequired, MessageType.Erratum)
        End If

        ' The order check runs only when no earlier rule failed, so a missing date does not also
        ' produce a comparison error. For example, a start date one day after the end date gives
        ' only StartEndComparison.
        If (Me.IsValid) AndAlso (Me.StartDate > Me.EndDate) Then
            AddValidationError("StartDate", StringTable.ValidationErrorMessages.DateRanges.StartEndComparison, MessageType.Erratum)
        End If

        ' Only clinic scope requires a selection here. The other scopes are not checked for one.
        If Me.IsLocationClinic AndAlso Me.SelectedClinic Is Nothing Then
            AddValidationError("SelectedClinic", StringTable.Clinic.ValidationErrorMessages.ClinicRequired, MessageType.Erratum)
        End If

        ' Shows the error summary exactly when validation failed.
        Me.IsValidationErrorSummaryVisible = Not Me.IsValid

        Return Me.IsValid

    End Function

    Private Sub OnThreadedSearch(ByVal Parameter As Object)
        Dim _ClinicID As Integer? = Nothing
        Dim _LocalAgencyID As Integer? = Nothing
        Dim _StateAgencyID As Integer? = Nothing
        ' The clinic flag is tested first. In all-locations scope none of the branches run, so all
        ' three IDs stay Nothing.
        If Me.IsLocationClinic Then
            _ClinicID = Me.SelectedClinic.ID
        ElseIf Me.IsLocationLocalAgency Then
            _LocalAgencyID = Me.SelectedLocalAgency.ID
        ElseIf Me.IsLocationStateWide Then
            _StateAgencyID = Me.SelectedStateAgency.ID
        End If

        ' These fallbacks apply the same default range as Initialize.
        If Me.StartDate = Nothing Then
            Me.StartDate = TormevoDate.Today.AddMonths(-1)
        End If

        If Me.EndDate = Nothing Then
            Me.EndDate = TormevoDate.Today
        End If

        ' The model query's result is wrapped in a new thread-safe collection. The setter raises a
        ' notification, and the final RaisePropertyChanged raises it again.
        Me.IssuedFormulae = New ThreadSafeObservableCollection(Of FormulaIssued)(FormulaIssued.GetIssuedFormulaFromInventoryOrWarehouse(_ClinicID, _LocalAgencyID, _StateAgencyID, m_FamilyWICID, Me.StartDate, Me.EndDate, Me.IsIncludeFormulaWareHouse))

        Me.IsPageLoading = False

        ' Errors are cleared once results arrive, and IsInEditRange is re-raised for the view.
        Me.ClearAllValidationErrors()
        Me.RaisePropertyChanged("IsInEditRange")
        RaisePropertyChanged("IssuedFormulae")
    End Sub

#End Region

#Region "Cancel"

    Private Sub OnCancel(ByVal Obj As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#End Region

#Region "ConvertWorkLocation"
    ''' <summary>
    ''' Each converter builds one view model per model item, in input order. An empty input gives an
    ''' empty list, and a Nothing input throws when For Each starts.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(ByVal StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        Dim results As New List(Of StateAgencyVM)
        Dim _StateAgencyVM As StateAgencyVM

        For Each _StateAgency As StateAgency In StateAgencies
            _StateAgencyVM = New StateAgencyVM With {.StateAgency = _StateAgency}
            results.Add(_StateAgencyVM)
        Next
        Return results
    End Function

    Private Function ConvertToLocalAgencyVM(ByVal LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim results As New List(Of LocalAgencyVM)
        Dim _LocalAgencyVM As LocalAgencyVM

        For Each _LocalAgency As LocalAgency In LocalAgencies
            _LocalAgencyVM = New LocalAgencyVM
            _LocalAgencyVM.LocalAgency = _LocalAgency
            results.Add(_LocalAgencyVM)
        Next
        Return results
    End Function

    Private Function ConvertToClinicVM(ByVal Clinics As IList(Of Model.Clinic)) As List(Of ClinicVM)
        Dim results As New List(Of ClinicVM)
        Dim _ClinicVM As ClinicVM

        For Each _Clinic As Model.Clinic In Clinics
            _ClinicVM = New ClinicVM
            _ClinicVM.Clinic = _Clinic
            results.Add(_ClinicVM)
        Next
        Return results
    End Function
#End Region

    ''' <summary>
    ''' Filters the cached Shared clinic list by each Clinic's LocalAgencyID and returns the IDs in
    ''' cached order. If no clinic matches, the list is empty.
    ''' </summary>
    Public Function GetClinicIDsForLocalAgencyID(LocalAgencyID As Integer) As List(Of Integer)
        Dim _Clinics As List(Of ClinicVM) = m_AllClinicsForUser.Where(Function(_C) _C.Clinic.LocalAgencyID = LocalAgencyID).Distinct().ToList()
        Dim Results As New List(Of Integer)

        For Each _Clinic As ClinicVM In _Clinics
            Results.Add(_Clinic.ID)
        Next

        Return Results
    End Function

    ''' <summary>
    ''' Queries the model rather than the cached lists: it gets the state agency's local agencies,
    ''' then their clinics, and returns distinct IDs in ascending order. For example, clinics 12, 3
    ''' and 12 give [3, 12].
    ''' </summary>
    Public Function GetAllClinicIDsUnderStateAgency(StateAgencyID As Integer) As List(Of Integer)
        Dim _LocalAgencyIDs As List(Of Integer) = LocalAgency.GetLocalAgenciesByStateAgencyID(StateAgencyID).Select(Function(_LA) _LA.ID).Distinct().ToList()
        Return Model.Clinic.GetClinicsByLocalAgencyIDs(_LocalAgencyIDs).Select(Function(_C) _C.ID).Distinct().OrderBy(Function(ID) ID).ToList()
    End Function

#End Region

End Class
