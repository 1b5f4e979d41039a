' Builds the vendor dashboard view model. The constructor publishes a vendor-changed event with no
' vendor, loads the logged-in user's dashboard groups for the active location level, keeps only
' the groups of type 3 that have tiles, and creates the news display. The commands then respond to
' the user. One opens a news popup for a chosen item or an empty one. The others navigate by
' publishing events through EventService, passing a page name for tasks and batch processing and a
' page ID for a dashboard tile.
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports System.Reflection
Imports Tormevo.Framework.Messaging

''' <summary>
''' ViewModel for Vendor Dashboard
''' </summary>
Public Class VendorDashboard
    Inherits ViewModelBase

#Region "Public Properties"
    Private m_DashboardGroupVM As DashboardGroupVM
    Public Property DashboardGroupVM() As DashboardGroupVM
        Get
            Return m_DashboardGroupVM
        End Get
        Set(ByVal value As DashboardGroupVM)
            m_DashboardGroupVM = value
            MyBase.RaisePropertyChanged("DashboardGroupVM")
        End Set
    End Property

    Private m_DisplayNewsItemVM As DisplayNewsItem
    Public Property DisplayNewsItemVM() As DisplayNewsItem
        Get
            Return m_DisplayNewsItemVM
        End Get
        Set(ByVal value As DisplayNewsItem)
            m_DisplayNewsItemVM = value
            MyBase.RaisePropertyChanged("DisplayNewsItemVM")
        End Set
    End Property


    Public Property DashBoardNewsDisplayVM As DashBoardNewsDisplay


#End Region


#Region "Commands"

    ''' <summary>
    ''' Set screen for News all 
    ''' </summary>
    Public ReadOnly Property ShowAllNewsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnShowAllNews)
        End Get
    End Property

    ''' <summary>
    ''' The argument must be a NewsItem or Nothing; CType throws InvalidCastException for any other
    ''' type.
    ''' </summary>
    Private Sub OnShowAllNews(value As Object)

        ' Clearing first raises a change, so bindings drop the previous item before the new one is
        ' assigned.
        Me.DisplayNewsItemVM = Nothing
        If value IsNot Nothing Then
            Dim newsItem As NewsItem = CType(value, NewsItem)
            Me.DisplayNewsItemVM = New DisplayNewsItem(newsItem.News)

        Else
            Me.DisplayNewsItemVM = New DisplayNewsItem()
        End If
        ' Setting False before True makes every call pass through a change of value, even when the
        ' flag was already True.
        Me.DisplayNewsItemVM.ShowNewsPopup = False
        Me.DisplayNewsItemVM.ShowNewsPopup = True
        MyBase.RaisePropertyChanged("DisplayNewsItemVM")

    End Sub

#End Region

    Public Sub New()
        ' Publishes CurrentVendorChangedEvent with Nothing as its payload before the tiles are
        ' loaded.
        EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(Nothing)

        Dim navDashboardGroup As New Model.NavDashboardGroup()

        ' Only the level that matches LocationContext passes its selected ID; the other two pass
        ' 0. For example, a Local context sends (0, SelectedLocalAgency.ID, 0). Because If
        ' evaluates only the chosen branch, selections for non-matching levels are never read.
        Dim dashboardGroups = navDashboardGroup.GetNavDashboardGroupsForUser(Model.AppUser.LoggedInUser.ID,
                                                                            New Integer?(If(Model.AppUser.LocationContext = Model.LocationContext.State, Model.AppUser.SelectedStateAgency.ID, 0)),
                                                                            New Integer?(If(Model.AppUser.LocationContext = Model.LocationContext.Local, Model.AppUser.SelectedLocalAgency.ID, 0)),
                                                                            New Integer?(If(Model.AppUser.LocationContext = Model.LocationContext.Clinic, Model.AppUser.SelectedClinicLocation.ID, 0))).ToList()
        ' Keeps only groups whose DashboardTypeID is 3, ordered by DisplayOrder so tiles appear in
        ' their configured order.
        Dim sorteddashboardGroups = (From _Item In dashboardGroups Order By _Item.DisplayOrder Where _Item.DashboardTypeID = 3 Select _Item).ToList()


        Me.DashboardGroupVM = New DashboardGroupVM()
        'Enumerate through the group list to obtain only the tiles for the given level 

        Me.DashboardGroupVM.DashboardItems = New ObservableCollection(Of DashboardGroup)()

        For Each dashboardGroup In sorteddashboardGroups
            ' Groups whose item list is Nothing or empty are skipped, so no empty tile group is
            ' shown. The checks are nested so Count is never read on Nothing.
            If dashboardGroup.NavDashboardItems IsNot Nothing Then
                If dashboardGroup.NavDashboardItems.Count > 0 Then
                    Me.DashboardGroupVM.DashboardItems.Add(New DashboardGroup(dashboardGroup))
                End If
            End If
        Next

        Me.DashBoardNewsDisplayVM = New DashBoardNewsDisplay()

    End Sub

#Region "Commands"
    Public ReadOnly Property NavigateTasksCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigateTasksCommand)
        End Get
    End Property

    Public ReadOnly Property NavigateBatchProcessCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigateBatchProcessCommand)
        End Get
    End Property

    ''' <summary>
    ''' Navigate to Task Management
    ''' </summary>
    Private Sub OnNavigateTasksCommand(Paramater As Object)

        Dim navEvent = EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        ' Navigates by page name, unlike dashboard tiles, which navigate by page ID.
        navEvent.Publish("TaskManagement")

    End Sub


    Private Sub OnNavigateBatchProcessCommand(o As Object)
        EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish("ProcessDashboard")
    End Sub

    ''' <summary>Opens the page of a dashboard link (a DashboardItem): the page its permission opens.</summary>
    Public ReadOnly Property NavigateDashboardItemCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigateDashboardItem)
        End Get
    End Property

    Private Sub OnNavigateDashboardItem(Value As Object)
        Dim Item = TryCast(Value, DashboardItem)
        ' Does nothing when the value is not a DashboardItem or its permission has no page ID to
        ' open.
        If Item Is Nothing OrElse Item.NavDashboardItem.AppPermission Is Nothing OrElse Not Item.NavDashboardItem.AppPermission.NavPageID.HasValue Then Return
        ' Publishes the numeric page ID on a separate event instead of
        ' NavigationManagerNavigateEvent.
        EventService.GetEvent(Of VendorServicesNavigateByIDEvent).Publish(Item.NavDashboardItem.AppPermission.NavPageID.Value)
    End Sub

#End Region


End Class
