' View model for a popup that searches staff users by user name, first name and last name, then
' hands the chosen user to listeners through an event. The Lookup command marks the page as
' loading and runs the search through StartAsynchronousTasks. That worker replaces
' StaffLookupResults, checks that something came back, and sets WICStaffSelected, which together
' with SelectedStaff decides CreateEnabled. SelectStaff raises SelectButtonPressed with the
' current selection and closes the popup, while cancel only closes it.
Imports Tormevo.Clinic
Imports Tormevo.Framework
Imports System.Windows.Input
Imports Tormevo.Model

Public Class LookupWICStaff
    Inherits ViewModelBase


#Region " Private Data Elements "
    Private m_ShowPopup As Boolean
    Private m_WICStaffSelected As Boolean
    Private m_StaffLookupResults As ThreadSafeObservableCollection(Of AppUser)
    Private m_SelectedStaff As AppUser
    ''' <summary>
    ''' Starts off so nothing can be created before a selection exists. It turns on when
    ''' SelectedStaff gets a non-null value, or when WICStaffSelected becomes true while a selection
    ''' is held.
    ''' </summary>
    Private m_CreateEnabled As Boolean = False
    Private m_LookupEnabled As Boolean = True
    Private m_UserName As String = String.Empty
    Private m_FirstName As String = String.Empty
    Private m_LastName As String = String.Empty

    Private m_StaffMessage As String
    Private m_StaffMessageVisible As Boolean = False

#End Region

#Region " Public Data Elements "

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property WICStaffSelected() As Boolean
        Get
            Return m_WICStaffSelected
        End Get
        Set(ByVal value As Boolean)
            ' Only a true value recomputes CreateEnabled, and a false value leaves it untouched.
            ' That is why OnThreadedLookup clears CreateEnabled itself before setting this to
            ' false.
            m_WICStaffSelected = value
            If value = True Then
                If SelectedStaff IsNot Nothing Then
                    CreateEnabled = True
                Else
                    CreateEnabled = False
                End If
            End If

            RaisePropertyChanged("WICStaffSelected")
        End Set
    End Property

    Public Property StaffLookupResults() As ThreadSafeObservableCollection(Of AppUser)
        Get
            Return m_StaffLookupResults
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of AppUser))
            m_StaffLookupResults = value
            RaisePropertyChanged("StaffLookupResults")
        End Set
    End Property

    Public Property SelectedStaff() As AppUser
        Get
            Return m_SelectedStaff
        End Get
        Set(ByVal value As AppUser)
            ' Any non-null user enables create, even before a lookup has validated, and setting
            ' Nothing disables it.
            m_SelectedStaff = value
            If value IsNot Nothing Then
                CreateEnabled = True
            Else
                CreateEnabled = False
            End If
            RaisePropertyChanged("SelectedStaff")
        End Set
    End Property

    Public Property CreateEnabled() As Boolean
        Get
            Return m_CreateEnabled
        End Get
        Set(ByVal value As Boolean)
            m_CreateEnabled = value
            RaisePropertyChanged("CreateEnabled")
        End Set
    End Property


    Public Property LookupEnabled() As Boolean
        Get
            Return m_LookupEnabled
        End Get
        Set(ByVal value As Boolean)
            m_LookupEnabled = value
            RaisePropertyChanged("LookupEnabled")
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal value As String)
            m_UserName = value
            RaisePropertyChanged("UserName")
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return m_FirstName
        End Get
        Set(ByVal value As String)
            m_FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return m_LastName
        End Get
        Set(ByVal value As String)
            m_LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Public Property StaffMessage() As String
        Get
            Return m_StaffMessage
        End Get
        Set(ByVal value As String)
            m_StaffMessage = value
            RaisePropertyChanged("StaffMessage")
        End Set
    End Property

    Public Property StaffMessageVisible() As Boolean
        Get
            Return m_StaffMessageVisible
        End Get
        Set(ByVal value As Boolean)
            m_StaffMessageVisible = value
            RaisePropertyChanged("StaffMessageVisible")
        End Set
    End Property


#End Region

#Region " Event Declarations "

    Public Event SelectButtonPressed(ByVal _staff As AppUser)

#End Region

#Region " Commands "

    Public ReadOnly Property Lookup() As ICommand
        Get
            ' Each read builds a new RelayCommand wired to OnLookup with no execute condition
            ' passed.
            Return New RelayCommand(AddressOf OnLookup)
        End Get
    End Property

    Public ReadOnly Property SelectStaff() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSelect)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

    Private Sub OnLookup(ByVal NavigateTo As Object)
        ' Set here and cleared at the end of OnThreadedLookup, so the flag covers the whole
        ' search. The tuple pairs the worker with its argument, and this worker needs none.
        IsPageLoading = True
        StartAsynchronousTasks(
            New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedLookup, Nothing))

    End Sub

    Private Sub OnThreadedLookup(ByVal Obj As Object)

        ' The collection is replaced as a whole rather than filled in place, so bindings see a
        ' single StaffLookupResults change per search.
        StaffLookupResults = New ThreadSafeObservableCollection(Of AppUser)(Family.LookupWICStaff(UserName, FirstName, LastName))
        ClearAllValidationErrors()

        ' For example, a search matching no users gives a count of zero. Validate then posts the
        ' no-results message and returns false, so create is disabled and WICStaffSelected is set
        ' to false.
        If Validate() Then
            StaffMessageVisible = False

            ' Setting this true re-derives CreateEnabled from whatever SelectedStaff currently
            ' holds.
            WICStaffSelected = True

        Else
            CreateEnabled = False

            WICStaffSelected = False

        End If

        IsPageLoading = False
    End Sub

    Private Sub OnSelect(ByVal NavigateTo As Object)
        ' Handlers get SelectedStaff as it stands, which is Nothing if no row was picked. Since
        ' RaiseEvent runs the handlers before returning, the popup closes only after they finish.
        RaiseEvent SelectButtonPressed(SelectedStaff)
        ShowPopup = False
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Closes without raising SelectButtonPressed, so listeners receive no user.
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' StaffLookupResults must already be assigned when this runs. It checks only the result count,
    ''' posting an informational status message rather than a validation error when the count is
    ''' zero.
    ''' </summary>
    Private Function Validate() As Boolean
        'handle specific need for showing message when zero results are found
        If StaffLookupResults.Count = 0 Then
            PostStatusMessage(StringTable.FamilySearch.NoResultsFound, Events.StatusMessageTypeEnum.Informational)
            Return False
        End If
        Return True
    End Function
End Class
