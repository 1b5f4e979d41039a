' Keeps the docking panel's three navigation bar flags in step with ShowNavigationBarEvent
' messages. The constructor subscribes a handler on the UI thread, and that handler sets the bound
' properties, each of which raises PropertyChanged. Unload removes the subscription, so it must be
' called to stop a discarded instance from receiving updates.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class DockingPanelVM
    Inherits ViewModelBase

    Public Sub New()

        ' ThreadOption.UIThread makes the handler run on the UI thread, so the property changes
        ' reach bound controls on the thread that owns them.
        EventAggregatorservice.EventService.GetEvent(Of ShowNavigationBarEvent)().Subscribe(New Action(Of ShowNavigationBarEventArgs)(AddressOf OnShowNavigationBarEvent), ThreadOption.UIThread)

    End Sub

    Private Sub OnShowNavigationBarEvent(eventArgs As ShowNavigationBarEventArgs)

        ' Both ShowPinned and ShowUnpinned turn all three flags on, and any other value turns all
        ' three off.
        Select Case eventArgs.NavigationBarType
            Case NavigationBarTypeEnum.ShowPinned, NavigationBarTypeEnum.ShowUnpinned
                IsNavigationBarVisible = True
                IsNavigationBarExpanded = True
                IsNavigationBarPinned = True
            Case Else
                IsNavigationBarVisible = False
                IsNavigationBarExpanded = False
                IsNavigationBarPinned = False
        End Select
    End Sub

    Public Overrides Sub Unload()
        MyBase.Unload()

        ' A new delegate to the same handler on this instance is enough to match the one
        ' registered in the constructor.
        EventAggregatorservice.EventService.GetEvent(Of ShowNavigationBarEvent)().Unsubscribe(New Action(Of ShowNavigationBarEventArgs)(AddressOf OnShowNavigationBarEvent))
    End Sub

    Private m_IsNavigationBarVisible As Boolean = False
    Public Property IsNavigationBarVisible() As Boolean
        Get
            Return m_IsNavigationBarVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsNavigationBarVisible = value
            RaisePropertyChanged("IsNavigationBarVisible")
        End Set
    End Property

    Private m_IsNavigationBarExpanded As Boolean = False
    Public Property IsNavigationBarExpanded() As Boolean
        Get
            Return m_IsNavigationBarExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsNavigationBarExpanded = value
            RaisePropertyChanged("IsNavigationBarExpanded")
        End Set
    End Property

    Private m_IsNavigationBarPinned As Boolean = False
    Public Property IsNavigationBarPinned() As Boolean
        Get
            Return m_IsNavigationBarPinned
        End Get
        Set(ByVal value As Boolean)
            m_IsNavigationBarPinned = value
            RaisePropertyChanged("IsNavigationBarPinned")
        End Set
    End Property


End Class
