''' <summary>
''' One dashboard group being edited on the edit dashboard screens: its description, icon,
''' display order and links. The screen re-sorts the groups on UpdateGroupDisplayOrder and marks
''' itself dirty on UpdatePageIsDirty.
''' </summary>
Public Class DashboardUnit
    Inherits ViewModelBase

    Public Event UpdateGroupDisplayOrder(ByVal NewDisplayOrder As Integer)
    Public Event UpdatePageIsDirty()

    Private m_NavDashboardGroup As Model.NavDashboardGroup

    ''' <summary>A new, empty group: no display order yet, no links.</summary>
    Public Sub New()
        Me.New(New Model.NavDashboardGroup With {.NavDashboardItems = New List(Of Model.NavDashboardItem)}, False)
    End Sub

    Public Sub New(NavDashboardGroup As Model.NavDashboardGroup, IsReadOnly As Boolean)
        m_NavDashboardGroup = NavDashboardGroup
        PageIsReadOnly = IsReadOnly
        DashboardLinks = New ObservableCollection(Of DashboardItem)(
            If(NavDashboardGroup.NavDashboardItems, New List(Of Model.NavDashboardItem)).Select(Function(_Item) New DashboardItem(_Item)))
        DeleteDashboardLinks = New List(Of DashboardItem)
    End Sub

    Public Property NavDashboardGroup As Model.NavDashboardGroup
        Get
            Return m_NavDashboardGroup
        End Get
        Set(value As Model.NavDashboardGroup)
            m_NavDashboardGroup = value
        End Set
    End Property

    ''' <summary>The group's links, and those removed from it that the save deletes.</summary>
    Public Property DashboardLinks As ObservableCollection(Of DashboardItem)
    Public Property DeleteDashboardLinks As List(Of DashboardItem)

    ''' <summary>
    ''' The group's place on the dashboard; Nothing for a new group not placed yet. A change is
    ''' reported (UpdateGroupDisplayOrder) while the old order still stands, so the screen can move
    ''' the other groups out of the way, and then kept.
    ''' </summary>
    Public Property DisplayOrder As Integer?
        Get
            Return If(m_NavDashboardGroup.DisplayOrder > 0, m_NavDashboardGroup.DisplayOrder, New Integer?)
        End Get
        Set(value As Integer?)
            If value.HasValue Then RaiseEvent UpdateGroupDisplayOrder(value.Value)
            m_NavDashboardGroup.DisplayOrder = value.GetValueOrDefault()
            Changed("DisplayOrder")
        End Set
    End Property

    ''' <summary>The group's title.</summary>
    Public Property Description As String
        Get
            Return m_NavDashboardGroup.Title
        End Get
        Set(value As String)
            m_NavDashboardGroup.Title = value
            Changed("Description")
        End Set
    End Property

    Public Property SelectedIcon As String
        Get
            Return m_NavDashboardGroup.Icon
        End Get
        Set(value As String)
            m_NavDashboardGroup.Icon = value
            Changed("SelectedIcon")
        End Set
    End Property

    Private Sub Changed(PropertyName As String)
        PageIsDirty = True
        RaisePropertyChanged(PropertyName)
        RaiseEvent UpdatePageIsDirty()
    End Sub
End Class
