' Wraps a NavDashboardGroup for display, exposing its title, its icon and a list of DashboardItem
' wrappers that the constructor builds once, sorted by DisplayOrder. When ProxyService reports the
' app online, every item is kept. Offline, an item is kept only if the user's permissions resolve
' it to a cached NavPage that allows disconnected use.
Imports System.Collections.ObjectModel
Imports Tormevo.Model

Public Class DashboardGroup : Inherits ViewModelBase
    Private m_NavDashboardGroup As NavDashboardGroup

    Public Sub New(ByVal Group As NavDashboardGroup)
        m_NavDashboardGroup = Group
        ' Sorting happens before the offline filter, so the filtered list keeps the DisplayOrder
        ' sequence.
        Dim orderedList = (From _NavDashboardItem In m_NavDashboardGroup.NavDashboardItems
                           Order By _NavDashboardItem.DisplayOrder
                           Select New DashboardItem(_NavDashboardItem)).ToList()

        If ProxyService.DisconnectedParameters.Online Then
            _Items = New ObservableCollection(Of DashboardItem)(orderedList)
        Else
            Dim lNavPageList As List(Of NavPage) = Cache.RetrieveList(Of NavPage)(0)
            Dim lAppPermissionList As List(Of AppPermission) = AppUser.AppUserPermissions
            Dim offLinePermitedList As New List(Of DashboardItem)
            For Each dashboardItem In orderedList
                Dim appPermission As AppPermission = lAppPermissionList.Find(Function(i As AppPermission) i.ID = dashboardItem.AppPermissionCode)
                ' An item is dropped if no permission matches its AppPermissionCode, or if the
                ' matching permission has no NavPageID.
                If appPermission IsNot Nothing AndAlso appPermission.NavPageID Is Nothing = False Then
                    Dim navPage As NavPage = lNavPageList.Find(Function(i As NavPage) i.ID = appPermission.NavPageID.Value)
                    If navPage IsNot Nothing Then
                        If navPage.AllowDisconnected = True Then
                            offLinePermitedList.Add(dashboardItem)
                        End If
                    End If
                End If
            Next

            ' An offline group can end up with an empty Items collection, but Items is never
            ' Nothing after construction.
            _Items = New ObservableCollection(Of DashboardItem)(offLinePermitedList)

        End If
    End Sub

    Public ReadOnly Property NewsHeader As String
        Get
            Return m_NavDashboardGroup.Title
        End Get
    End Property

    Public ReadOnly Property DashboardBoxType As String
        Get
            Return m_NavDashboardGroup.Icon
        End Get
    End Property

    Private _Items As ObservableCollection(Of DashboardItem)

    Public ReadOnly Property Items() As ObservableCollection(Of DashboardItem)
        Get
            Return _Items
        End Get
    End Property

End Class
