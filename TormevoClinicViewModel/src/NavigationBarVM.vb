' Keeps two visibility flags, one for the participant services navigation bar and one for the
' vendor management navigation bar. ShowNavigationBarEvent messages from the event aggregator
' drive both flags. Each message leaves at most one of the flags true.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class NavigationBarVM
    Inherits ViewModelBase

    Private m_IsParticipantServicesNavBarVisible As Boolean
    Public Property [IsParticipantServicesNavBarVisible] As Boolean
        Get
            Return m_IsParticipantServicesNavBarVisible
        End Get
        Set(value As Boolean)
            m_IsParticipantServicesNavBarVisible = value
            RaisePropertyChanged("IsParticipantServicesNavBarVisible")
        End Set
    End Property


    Private m_IsVendorManagementNavBarVisible As Boolean
    Public Property [IsVendorManagementNavBarVisible] As Boolean
        Get
            Return m_IsVendorManagementNavBarVisible
        End Get
        Set(value As Boolean)
            m_IsVendorManagementNavBarVisible = value
            RaisePropertyChanged("IsVendorManagementNavBarVisible")
        End Set
    End Property


    ''' <summary>
    ''' The handler is marshalled to the UI thread, so the resulting property change notifications
    ''' reach bound views on the thread that owns them.
    ''' </summary>
    Public Sub New()
        'Subscribe to events
        EventAggregatorService.EventService.GetEvent(Of ShowNavigationBarEvent).Subscribe(AddressOf OnShowNavigationBar, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

    End Sub

    Private Sub OnShowNavigationBar(e As ShowNavigationBarEventArgs)
        ' Each branch clears the other flag before setting its own, so both bars are never shown
        ' at once, not even briefly. Any other bar type hides both.
        Select Case e.NavigationBarType
            Case NavigationBarTypeEnum.PatientServices
                IsVendorManagementNavBarVisible = False
                IsParticipantServicesNavBarVisible = True
            Case NavigationBarTypeEnum.VendorManagement
                IsParticipantServicesNavBarVisible = False
                IsVendorManagementNavBarVisible = True
            Case Else
                IsParticipantServicesNavBarVisible = False
                IsVendorManagementNavBarVisible = False
        End Select
    End Sub


End Class
