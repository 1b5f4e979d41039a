''' <summary>
''' The home screen a user lands on after signing in or choosing a work location; login,
''' password and shell screens navigate to "Dashboard" with a new one of these. It shows who is
''' signed in and where, the user's groups of the main dashboard (DashboardTypeID 1, the one
''' EditDashboard edits) and the news of the location, loaded as VendorDashboard loads its own.
''' </summary>
Public Class Dashboard
    Inherits ViewModelBase

    ''' <summary>The main dashboard's type (EditDashboard edits the groups of this type).</summary>
    Private Const MainDashboardTypeID As Integer = 1

    Private m_DashboardGroupVM As DashboardGroupVM

    Public Sub New()
        MyBase.New()
        PageTitle = "Dashboard"

        Dim user As Model.AppUser = Model.AppUser.LoggedInUser
        If user Is Nothing Then Return
        LoggedinUserName = user.FullName
        Select Case Model.AppUser.LocationContext
            Case Model.LocationContext.State
                SelectedLocationName = Model.AppUser.SelectedStateAgency.StateAgencyName
            Case Model.LocationContext.Local
                SelectedLocationName = Model.AppUser.SelectedLocalAgency.LocalAgencyName
            Case Model.LocationContext.Clinic
                SelectedLocationName = Model.AppUser.SelectedClinicLocation.ClinicName
        End Select

        ' Only the ID of the level the user works at is sent; the other two are 0.
        Dim dashboardGroups = New Model.NavDashboardGroup().GetNavDashboardGroupsForUser(user.ID,
                                    If(Model.AppUser.LocationContext = Model.LocationContext.State, Model.AppUser.SelectedStateAgency.ID, 0),
                                    If(Model.AppUser.LocationContext = Model.LocationContext.Local, Model.AppUser.SelectedLocalAgency.ID, 0),
                                    If(Model.AppUser.LocationContext = Model.LocationContext.Clinic, Model.AppUser.SelectedClinicLocation.ID, 0))
        DashboardGroupVM = New DashboardGroupVM With {
            .DashboardItems = New ObjectModel.ObservableCollection(Of DashboardGroup)(
                dashboardGroups.Where(Function(_G) _G.DashboardTypeID = MainDashboardTypeID AndAlso _G.NavDashboardItems IsNot Nothing AndAlso _G.NavDashboardItems.Count > 0).
                                OrderBy(Function(_G) _G.DisplayOrder).Select(Function(_G) New DashboardGroup(_G)))}

        DashBoardNewsDisplayVM = New DashBoardNewsDisplay()
    End Sub

    Public Property DashboardGroupVM As DashboardGroupVM
        Get
            Return m_DashboardGroupVM
        End Get
        Set(value As DashboardGroupVM)
            m_DashboardGroupVM = value
            RaisePropertyChanged("DashboardGroupVM")
        End Set
    End Property

    ''' <summary>The news of the user's location.</summary>
    Public Property DashBoardNewsDisplayVM As DashBoardNewsDisplay

    ''' <summary>Opens the page of a dashboard link (a DashboardItem): the page its permission opens.</summary>
    Public ReadOnly Property NavigateDashboardItemCommand As Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigateDashboardItem)
        End Get
    End Property

    Private Sub OnNavigateDashboardItem(Value As Object)
        Dim Item = TryCast(Value, DashboardItem)
        If Item Is Nothing OrElse Item.NavDashboardItem.AppPermission Is Nothing OrElse Not Item.NavDashboardItem.AppPermission.NavPageID.HasValue Then Return
        EventService.GetEvent(Of Events.NavigationManagerNavigateByIDEvent).Publish(Item.NavDashboardItem.AppPermission.NavPageID.Value)
    End Sub

End Class
