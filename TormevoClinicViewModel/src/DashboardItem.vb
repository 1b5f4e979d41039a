''' <summary>
''' One link (tile) of a dashboard group, wrapping its NavDashboardItem.
''' </summary>
Public Class DashboardItem
    Inherits ViewModelBase

    Private m_NavDashboardItem As Model.NavDashboardItem

    Public Sub New(ByVal NavDashboardItem As Model.NavDashboardItem)
        m_NavDashboardItem = NavDashboardItem
    End Sub

    ''' <summary>The wrapped item; set to the item as saved once its changes are stored.</summary>
    Public Property NavDashboardItem As Model.NavDashboardItem
        Get
            Return m_NavDashboardItem
        End Get
        Set(value As Model.NavDashboardItem)
            m_NavDashboardItem = value
            RaisePropertyChanged("NavDashboardItem")
        End Set
    End Property

    ''' <summary>
    ''' The permission that opens the item; 0 when it needs none.
    ''' </summary>
    Public ReadOnly Property AppPermissionCode As Integer
        Get
            Return If(m_NavDashboardItem.AppPermission Is Nothing, 0, m_NavDashboardItem.AppPermission.ID)
        End Get
    End Property
End Class
