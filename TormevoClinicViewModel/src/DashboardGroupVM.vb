' Holds the DashboardGroup collection for the dashboard, notifying bindings when the whole
' collection is replaced.
Imports System.Collections.ObjectModel

Public Class DashboardGroupVM : Inherits ViewModelBase
    Private m_DashboardItems As ObservableCollection(Of DashboardGroup)


    Public Property DashboardItems() As ObservableCollection(Of DashboardGroup)
        Get
            Return m_DashboardItems
        End Get
        Set(ByVal value As ObservableCollection(Of DashboardGroup))
            m_DashboardItems = value
            ' The name passed here must match the property name exactly, or bound views will not
            ' refresh.
            RaisePropertyChanged("DashboardItems")
        End Set
    End Property
End Class
