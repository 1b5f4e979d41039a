' Backs a popup that lists a family's active alerts and lets the user close it. The constructor
' loads the family's alerts, wraps each in an Alert, then passes that list to an Alerts view
' model. The cancel command hides the popup and raises PopupClosed so the owner can react.
Imports System.Windows.Documents

Public Class FamilyAlertsFlow
    Inherits ViewModelBase
    Private DismissedAlertId As Integer
    Private m_DismissedAlerts As List(Of Integer)
    Public Event PopupClosed()
    Private m_AlertsVM As Alerts
    Public Property AlertsVM As Alerts
        Get
            Return m_AlertsVM
        End Get
        Set(ByVal value As Alerts)
            m_AlertsVM = value
        End Set
    End Property
    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_AlertsFlowDocument As FlowDocument

    Private m_AlertFamilyList As List(Of Model.AlertFamily)

    Private m_AlertsList As List(Of Alert)
    ''' <summary>
    ''' Assigning a new list here does not rebuild AlertsVM.
    ''' </summary>
    Public Property AlertsList As List(Of Alert)
        Get
            Return m_AlertsList
        End Get
        Set(value As List(Of Alert))
            m_AlertsList = value
        End Set
    End Property

    ''' <summary>
    ''' A new RelayCommand is built on every read, each routing to OnCancel.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As Windows.Input.ICommand
        Get
            Dim action = New System.Action(Of Object)(AddressOf OnCancel)
            Return New RelayCommand(action)
        End Get
    End Property

    ''' <summary>
    ''' ShowPopup is cleared before the event is raised, so handlers already see the popup as
    ''' hidden.
    ''' </summary>
    Private Sub OnCancel(param As Object)
        ShowPopup = False
        RaiseEvent PopupClosed()
    End Sub


    Public Sub New(familyId As Integer)
        m_AlertFamilyList = Model.AlertFamily.GetActiveAlertsforFamily(familyId)

        m_AlertsList = New List(Of Alert)
        For Each m_AlertFamily As Model.AlertFamily In m_AlertFamilyList
            Dim _Alert As New Alert(m_AlertFamily)
            m_AlertsList.Add(_Alert)
        Next
        ' Built after the loop so the Alerts view model receives the filled list.
        m_AlertsVM = New ViewModel.Alerts(AlertsList)
    End Sub

End Class
