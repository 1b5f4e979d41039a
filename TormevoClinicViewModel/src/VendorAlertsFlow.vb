' Builds a popup view model listing a vendor's active alerts. The constructor fetches the vendor's
' active AlertVendor records, wraps each one in an Alert and passes that list to a new Alerts
' object for the view to show. Cancelling raises PopupClosed and then clears ShowPopup.
Imports Tormevo.Common
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Windows.Documents
Imports System.Windows.Input

Public Class VendorAlertsFlow
    Inherits ViewModelBase

#Region " Private Vars "
    Private DismissedAlertId As Integer
    Private m_DismissedAlerts As List(Of Integer)
    Private m_ShowPopup As Boolean
    Private m_AlertsFlowDocument As FlowDocument
    Private m_AlertVendorList As List(Of AlertVendor)
#End Region

#Region " Public Props "
    Public Event PopupClosed()

    Private m_Alerts As Alerts
    Public Property Alerts() As Alerts
        Get
            Return m_Alerts
        End Get
        Set(value As Alerts)
            m_Alerts = value
            RaisePropertyChanged("Alerts")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_AlertsList As List(Of Alert)

    Public Property AlertsList() As List(Of Alert)
        Get
            Return m_AlertsList
        End Get
        Set(ByVal value As List(Of Alert))
            m_AlertsList = value
        End Set
    End Property
#End Region

#Region " Commands "
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Each read of this property creates a new RelayCommand, and every one of them runs
            ' OnCancel.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region " ICommand handlers "
    Private Sub OnCancel(ByVal param As Object)
        ' The event is raised before ShowPopup is cleared, so handlers of PopupClosed still see
        ' ShowPopup as True.
        RaiseEvent PopupClosed()
        ShowPopup = False
    End Sub

#End Region


#Region "Constructor"
    ''' <summary>
    ''' Builds the alert lists once, from the vendor's alerts that are active at construction time.
    ''' Nothing here reloads them later.
    ''' </summary>
    Public Sub New(VendorId As Integer)

        'Check if this user has any active alerts. 
        m_AlertVendorList = AlertVendor.GetActiveAlertsforVendor(VendorId)

        m_AlertsList = New List(Of Alert)

        For Each av As AlertVendor In m_AlertVendorList
            Dim a = New Alert(av)
            m_AlertsList.Add(a)
        Next

        ' Alerts is built from the list just filled, so it holds one Alert per active AlertVendor.
        ' With no active alerts it gets an empty list. The field is set directly, so no change
        ' notice is raised here.
        m_Alerts = New Alerts(AlertsList)

    End Sub

#End Region

End Class
