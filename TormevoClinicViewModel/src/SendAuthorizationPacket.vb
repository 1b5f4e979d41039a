' Backs the screen that marks the send-authorization-packet step complete. Save reloads the step
' from the model by AuthorizationStep's ID and stamps it with the logged-in user, the current time
' and the comment. It then stores the step, shows a success message and navigates to the vendor
' authorization view. Cancel only navigates back. AuthorizationStep must be set before saving.
Imports System.Windows.Input
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class SendAuthorizationPacket
    Inherits ViewModelBase
    Public Event OKButtonPressed()
    Private m_Comment As String
    Public Property Comment As String
        Get
            Return m_Comment
        End Get
        Set(value As String)
            m_Comment = value
            RaisePropertyChanged("Comment")
        End Set
    End Property
    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property AuthorizationStep As VendorAuthorizationStep

#Region "Commands"
    ''' <summary>
    ''' Both commands are built fresh on each read with no can-execute predicate, so they are always
    ''' enabled.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

    Private Sub OnCancel(param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
#Region "Save"
    ''' <summary>
    ''' There is no validation, so an empty or Nothing comment is saved as it is.
    ''' </summary>
    Private Sub OnOK(param As Object)

        ' The bound AuthorizationStep is read only for its ID; the edits go to the freshly loaded
        ' step.
        Dim updatedStep As Model.VendorAuthorizationStep = Model.VendorAuthorization.GetVendorAuthorizationStep(AuthorizationStep.VendorAuthorizationStepID)

        updatedStep.CompletedByAppUserID = AppUser.LoggedInUser.ID
        updatedStep.CompletedDatetime = TormevoDateTime.Now
        updatedStep.Comment = Comment

        ' The panel reload is flagged in every case, before the update runs.
        VendorNavigationManager.Current.ReloadNavPanel = True
        Model.VendorAuthorizationStep.UpdateVendorAuthorizationStep(updatedStep)
        Dim eventArgs As New Clinic.ViewModel.Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.AuthorizationPacketSuccess,
                                                                          Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.ShowStatusMessageBoxEvent)().Publish(eventArgs)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent)().Publish("VendorAuthorization")
    End Sub
#End Region
    ''' <summary>
    ''' Only the help link is set here; the caller assigns AuthorizationStep.
    ''' </summary>
    Public Sub New()
        HelpLink = Help.Authorization_Packet
    End Sub

End Class
