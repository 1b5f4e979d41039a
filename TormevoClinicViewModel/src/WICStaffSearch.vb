' Runs a staff search popup in which the user's location context decides which state agency, local
' agency and clinic pickers are shown, enabled and preselected. The search command builds criteria
' from the name fields and those selections, calls AppointmentModule, and fills AvailableStaff
' with StaffItem rows, skipping staff already held in SelectedStaffs. Done appends the checked
' rows to SelectedStaffs, while Cancel discards them. Both clear the list, reset SelectAll and
' raise OnStaffSelectionCompleted. Initialize runs from the constructor, so AppUser's context and
' selections must already be set when the view model is created.
Imports Tormevo.Framework.Composite
Imports Tormevo.Model
Imports Tormevo.Logging
Imports Tormevo.Common.WebServices
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Windows
Imports System.Windows.Input
Imports System.Collections.ObjectModel

Public Class WICStaffSearch
    Inherits ViewModelBase

#Region " Properties "
    ''' <summary>
    ''' Both Done and Cancel raise this with False.
    ''' </summary>
    Public Event OnStaffSelectionCompleted(ByVal ShowPopup As Boolean)
    ''' <summary>
    ''' Plain auto-property that raises no notification, so OnSearch raises "AvailableStaff" itself
    ''' after swapping in a new collection.
    ''' </summary>
    Public Property AvailableStaff As ObservableCollection(Of StaffItem)
    ''' <summary>
    ''' Accumulates picks across several searches and is emptied only by ClearSelectedStaff.
    ''' OnSearch hides any staff already held here.
    ''' </summary>
    Public Property SelectedStaffs As New List(Of StaffItem)
    ''' <summary>
    ''' These visibility and enabled flags are set only in Initialize and raise no change
    ''' notification.
    ''' </summary>
    Public Property IsStateVisible As Boolean
    Public Property IsLocalAgencyVisible As Boolean
    Public Property IsClinicVisible As Boolean
    Public Property IsStateEnabled As Boolean
    Public Property IsLocalAgencyEnabled As Boolean
    Public Property IsClinicEnabled As Boolean
    Public Property IsFirstNameExact As Boolean
    Public Property IsLastNameExact As Boolean
    Private m_SelectAll As Boolean


    ''' <summary>
    ''' The setter pushes the value onto every row's SelectSingle. With a null or empty list it
    ''' forces the flag back to False, so checking the header on an empty grid leaves it unchecked.
    ''' Ticking single rows never updates this flag.
    ''' </summary>
    Public Property SelectAll() As Boolean
        Get
            Return m_SelectAll
        End Get
        Set(ByVal value As Boolean)
            m_SelectAll = value

            If AvailableStaff IsNot Nothing AndAlso AvailableStaff.Count <> 0 Then
                For Each item As StaffItem In AvailableStaff
                    item.SelectSingle = value
                Next
            Else
                m_SelectAll = False
            End If

            RaisePropertyChanged("SelectAll")
        End Set
    End Property
    Private m_FirstName As String

    Public Property FirstName() As String
        Get
            Return m_FirstName
        End Get
        Set(ByVal value As String)
            m_FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property
    Private m_LastName As String

    Public Property LastName() As String
        Get
            Return m_LastName
        End Get
        Set(ByVal value As String)
            m_LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property
#End Region

#Region " Collections "
    Private m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    ''' <summary>
    ''' Returns all State Agencies for the current User.
    ''' </summary>
    Public ReadOnly Property StateAgencies() As List(Of StateAgencyVM)
        Get
            ' Each read builds new wrapper objects, so every read returns a different list from
            ' the last one and from the instance preselected in Initialize.
            m_AllStateAgenciesForUser = (From _StateAgency In AppUser.LoggedInUser.StateAgencies
                               Select New StateAgencyVM(_StateAgency)).ToList
            Return m_AllStateAgenciesForUser
        End Get
    End Property

    Private m_LocalAgencies As List(Of LocalAgencyVM)

    Public ReadOnly Property LocalAgencies() As List(Of LocalAgencyVM)
        Get
            m_LocalAgencies = (From _LocalAgency In AppUser.LoggedInUser.LocalAgencies
                               Select New LocalAgencyVM(_LocalAgency)).ToList
            Return m_LocalAgencies
        End Get
    End Property
    Private m_Clinics As List(Of ClinicVM)

    ''' <summary>
    ''' Returns all clinics for the current user.
    ''' </summary>
    Public ReadOnly Property Clinics() As List(Of ClinicVM)
        Get
            ' PopulateCriteria reads this to send every clinic ID when no clinic is chosen.
            m_Clinics = (From _Clinic In AppUser.LoggedInUser.Clinics
                        Select New ClinicVM(_Clinic)).ToList
            Return m_Clinics
        End Get
    End Property
#End Region

#Region " Selected Collections "
    Private m_SelectedStateAgency As StateAgencyVM

    Public Property SelectedStateAgency() As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(ByVal value As StateAgencyVM)
            m_SelectedStateAgency = value
            RaisePropertyChanged("SelectedStateAgency")
        End Set
    End Property
    Private m_SelectedLocalAgency As LocalAgencyVM

    Public Property SelectedLocalAgency() As LocalAgencyVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal value As LocalAgencyVM)
            m_SelectedLocalAgency = value

            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property
    Private m_SelectedClinic As ClinicVM

    Public Property SelectedClinic() As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal value As ClinicVM)
            m_SelectedClinic = value

            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns the LocationContext of the currently logged in user.
    ''' </summary>
    Public ReadOnly Property LocationContext() As LocationContext
        Get
            ' Initialize and PopulateCriteria both branch on this value.
            Return AppUser.LocationContext
        End Get
    End Property


#Region " Interface Event Handlers "

    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' Each read returns a new RelayCommand with no can-execute check, so the action is
            ' always allowed.
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property DoneCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDone)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

    Public Sub New()
        Initialize()
    End Sub
    Private Sub Initialize()
        ' In Clinic context only the clinic picker is shown, fixed to the user's clinic and left
        ' disabled. In LocalAgency context the agency is fixed and the clinic can be chosen. In
        ' StateAgency context all three are shown, with the state fixed.
        If Me.LocationContext = Model.LocationContext.Clinic Then
            Me.IsClinicVisible = True
            Me.IsLocalAgencyVisible = False
            Me.IsStateVisible = False
            Me.SelectedClinic = New ClinicVM(AppUser.SelectedClinicLocation)
        ElseIf Me.LocationContext = Model.LocationContext.LocalAgency Then

            Me.IsClinicVisible = True
            Me.IsLocalAgencyVisible = True
            Me.IsStateVisible = False
            Me.IsClinicEnabled = True
            ' SelectedClinic stays Nothing here, so a search covers all of the user's clinics
            ' until one is picked.
            Me.SelectedLocalAgency = New LocalAgencyVM(AppUser.SelectedLocalAgency)

        ElseIf Me.LocationContext = Model.LocationContext.StateAgency Then
            Me.IsClinicVisible = True
            Me.IsLocalAgencyVisible = True
            Me.IsStateVisible = True
            Me.IsClinicEnabled = True
            Me.IsLocalAgencyEnabled = True
            Me.SelectedStateAgency = New StateAgencyVM(AppUser.SelectedStateAgency)
        End If

    End Sub

    Private Sub OnSearch(ByVal Param As Object)
        ' Criteria are built before the old list is replaced.
        Dim criteria As StaffEventWICStaffSearchCriteria = PopulateCriteria()
        ' Runs while AvailableStaff still holds the previous rows, so it unchecks them before they
        ' are dropped.
        SelectAll = False
        AvailableStaff = New ObservableCollection(Of StaffItem)

        ' The code assumes the call returns a list, not Nothing.
        Dim searchResults As List(Of StaffEventWICStaffSearchResult) = AppointmentModule.GetAvailableWICStaffForStaffEvent(criteria)
        If searchResults.Count = 0 Then
            PostStatusMessage("No results found.", Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        Else
            For Each result As StaffEventWICStaffSearchResult In searchResults
                Dim resultCopy As StaffEventWICStaffSearchResult = result
                Dim availStaffItem As New StaffItem() With {.WICStaff = resultCopy.WICStaff, .SelectSingleVisible = True}
                ' Duplicates are matched by WICStaff.ID. If SelectedStaffs holds ID 7 and the
                ' search returns IDs 7 and 9, only 9 becomes a row.
                Dim isSameStaff = From s In Me.SelectedStaffs
                                    Where s.WICStaff.ID = resultCopy.WICStaff.ID

                If isSameStaff.Any Then
                    Continue For
                End If

                AvailableStaff.Add(availStaffItem)
            Next

            ' This reports no results when every match was already selected.
            If AvailableStaff.Count = 0 Then
                PostStatusMessage("No results found.", Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
            End If
        End If

        RaisePropertyChanged("AvailableStaff")
    End Sub

    ''' <summary>
    ''' A name is sent only when it is non-blank after trimming, but the untrimmed value is what
    ''' gets sent. Each exact-match flag travels only with its name.
    ''' </summary>
    Private Function PopulateCriteria() As StaffEventWICStaffSearchCriteria
        Dim criteria As New StaffEventWICStaffSearchCriteria
        criteria.ClinicIDs = New List(Of Integer)
        criteria.LocalAgencyIDs = New List(Of Integer)

        criteria.LocationContext = Me.LocationContext

        If Me.FirstName IsNot Nothing AndAlso Not String.IsNullOrEmpty(FirstName.Trim) Then
            criteria.StaffFirstName = Me.FirstName
            criteria.IsFirstNameExact = Me.IsFirstNameExact
        End If

        If Me.LastName IsNot Nothing AndAlso Not String.IsNullOrEmpty(LastName.Trim) Then
            criteria.StaffLastName = Me.LastName
            criteria.IsLastNameExact = Me.IsLastNameExact
        End If

        ' Relies on SelectedClinic having been set in Initialize for this context.
        If Me.LocationContext = LocationContext.Clinic Then
            criteria.ClinicIDs.Add(Me.SelectedClinic.ID)
        End If

        ' For example, with no clinic chosen and the user's clinics 3 and 5, ClinicIDs becomes {3,
        ' 5} and LocalAgencyIDs holds only the preselected agency.
        If Me.LocationContext = LocationContext.LocalAgency Then
            If Me.SelectedClinic IsNot Nothing Then
                criteria.ClinicIDs.Add(Me.SelectedClinic.ID)
            Else
                criteria.ClinicIDs.AddRange((From _Clinic In Me.Clinics Select _Clinic.ID).ToList)
            End If
            criteria.LocalAgencyIDs.Add(Me.SelectedLocalAgency.ID)
        End If

        ' Both ID lists fall back to every entry the user has. The state agency ID always comes
        ' from the one preselected in Initialize.
        If Me.LocationContext = LocationContext.StateAgency Then
            If Me.SelectedClinic IsNot Nothing Then
                criteria.ClinicIDs.Add(Me.SelectedClinic.ID)
            Else
                criteria.ClinicIDs.AddRange((From _Clinic In Me.Clinics Select _Clinic.ID).ToList)
            End If

            If Me.SelectedLocalAgency IsNot Nothing Then
                criteria.LocalAgencyIDs.Add(Me.SelectedLocalAgency.ID)
            Else
                criteria.LocalAgencyIDs.AddRange((From _LA In Me.LocalAgencies Select _LA.ID).ToList)
            End If
            criteria.SateAgencyID = Me.SelectedStateAgency.ID
        End If

        Return criteria
    End Function

    ''' <summary>
    ''' Keeps the same collection instance, so the bound grid is notified through the
    ''' ObservableCollection. SelectedStaffs is left untouched.
    ''' </summary>
    Private Sub OnClear(ByVal param As Object)
        LastName = Nothing
        FirstName = Nothing

        If AvailableStaff IsNot Nothing Then
            AvailableStaff.Clear()
        End If

        ' The list is empty by now, so the setter stores False in any case.
        SelectAll = False

    End Sub
    Private Sub OnDone(ByVal Param As Object)
        If Me.AvailableStaff IsNot Nothing Then
            ' AddRange consumes the query before the Clear below. Clearing first would add
            ' nothing.
            Me.SelectedStaffs.AddRange(From _StaffItem In Me.AvailableStaff
                                       Where _StaffItem.SelectSingle = True
                                       Select _StaffItem)
            Me.AvailableStaff.Clear()

        End If
        SelectAll = False
        RaiseEvent OnStaffSelectionCompleted(False)
    End Sub

    ''' <summary>
    ''' Drops any checks without adding to SelectedStaffs.
    ''' </summary>
    Private Sub OnCancel(ByVal Param As Object)
        If Me.AvailableStaff IsNot Nothing Then
            Me.AvailableStaff.Clear()

        End If
        SelectAll = False
        RaiseEvent OnStaffSelectionCompleted(False)
    End Sub
    ''' <summary>
    ''' Once this runs, staff picked earlier show up again in later searches.
    ''' </summary>
    Public Sub ClearSelectedStaff()
        Me.SelectedStaffs.Clear()
        RaisePropertyChanged("SelectedStaffs")
    End Sub

End Class
''' <summary>
''' One row of the search grid, wrapping a WICStaff with a checkbox state.
''' </summary>
Public Class StaffItem
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    Public Property StaffEventStaffID As Integer
    Public Property AccessibleLocations As List(Of StaffEventWICStaffSearchResult)

    Private m_SelectSingle As Boolean
    ''' <summary>
    ''' Set per row or in bulk by SelectAll, and read by OnDone to choose the rows to keep.
    ''' </summary>
    Public Property SelectSingle() As Boolean
        Get
            Return m_SelectSingle
        End Get
        Set(ByVal value As Boolean)
            m_SelectSingle = value
            RaisePropertyChanged("SelectSingle")
        End Set
    End Property
    Private m_SelectSingleVisible As Boolean

    ''' <summary>
    ''' OnSearch sets this to True for every row it creates.
    ''' </summary>
    Public Property SelectSingleVisible() As Boolean
        Get
            Return m_SelectSingleVisible
        End Get
        Set(ByVal value As Boolean)
            m_SelectSingleVisible = value
            RaisePropertyChanged("SelectSingleVisible")
        End Set
    End Property
    Private m_WICStaff As Model.WICStaff

    Public Property WICStaff() As Model.WICStaff
        Get
            Return m_WICStaff
        End Get
        Set(ByVal value As Model.WICStaff)
            m_WICStaff = value
            RaisePropertyChanged("WICStaff")
        End Set
    End Property

    ''' <summary>
    ''' When Person is missing, it is loaded through AppUser.GetUser and stored on the WICStaff, so
    ''' later reads reuse it. The format is "Last, First Middle", so parts "A", "B" and "C" give "A,
    ''' B C". An empty middle name leaves a trailing space.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            If WICStaff.Person Is Nothing Then
                WICStaff.Person = AppUser.GetUser(WICStaff.ID).Person
            End If
            Return WICStaff.Person.LastName & ", " & WICStaff.Person.FirstName & " " & WICStaff.Person.MiddleName
        End Get
    End Property
End Class
