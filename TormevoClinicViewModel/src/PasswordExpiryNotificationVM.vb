' Backs the notice shown when the signed-in user's password is about to expire, holding the days
' left and the associated-location status given at construction. Change Password publishes a
' navigation to the change-password view with a new ChangePasswordVM that carries that status.
' Cancel instead routes on the status and the user's default locations, either loading the work
' location and opening the dashboard or opening clinic selection. Each route publishes the
' navigation first and the page ID after it.
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.EventAggregatorService

Public Class PasswordExpiryNotificationVM
    Inherits ViewModelBase

#Region "Member Variables/ Properties"

    Private m_NoOfDaysForPasswordExpiration As Integer
    Public ReadOnly Property NoOfDaysForPasswordExpiration As Integer
        Get
            Return m_NoOfDaysForPasswordExpiration
        End Get
    End Property

    Private m_AssociatedLocationStatus As AssociatedLocationStatus
    Public ReadOnly Property AssociatedLocationStatus As AssociatedLocationStatus
        Get
            Return m_AssociatedLocationStatus
        End Get
    End Property

#End Region


#Region "Constructor"
    ''' <summary>
    ''' Leaves the days at 0 and the status at its enum's default value.
    ''' </summary>
    Public Sub New()
        MyBase.PageTitle = "Password Expiry Notification"
        ImageResource = "/Tormevo.Clinic.View;component/resources/images/applicant.png"
    End Sub

    Public Sub New(NoOfDaysLeft As Integer, AssociatedLocationsStatus As AssociatedLocationStatus)
        MyBase.PageTitle = "Password Expiry Notification"
        ImageResource = "/Tormevo.Clinic.View;component/resources/images/applicant.png"
        m_NoOfDaysForPasswordExpiration = NoOfDaysLeft
        m_AssociatedLocationStatus = AssociatedLocationsStatus
    End Sub

#End Region


#Region "COMMANDS"

#Region "ChangePasswordCommand"

    Public ReadOnly Property ChangePasswordCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnChangePassword))
        End Get
    End Property

    ''' <summary>
    ''' The command parameter is ignored; the status held by this view model is what the
    ''' change-password view receives.
    ''' </summary>
    Private Sub OnChangePassword(NavigateTo As Object)

        Dim navigateEvt As NavigateEvent = EventService.GetEvent(Of NavigateEvent)()
        Dim SetPageIdValue As Integer
        Dim passwordChangeVM As ChangePasswordVM = New ChangePasswordVM("PasswordExpiryNotice", AssociatedLocationStatus)
        navigateEvt.Publish(New NavigationPayload() With {.Destination = "ChangePasswordView", .DataContext = passwordChangeVM})
        SetPageIdValue = 80002
        EventService.GetEvent(Of SetPageIdEvent)().Publish(SetPageIdValue.ToString())


    End Sub

#End Region


#Region "CancelCommand"
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property

    Private Sub OnCancel(NavigateTo As Object)
        Dim navigateEvt As NavigateEvent = EventService.GetEvent(Of NavigateEvent)()
        Dim SetPageIdValue As Integer
        ' Tested first, so MULTIPLE_ASSOCIATED_LOCATIONS with any default set still goes to the
        ' dashboard; with ONLY_ONE_ASSOCIATED_LOCATION_NOT_SET_AS_DEFAULT neither branch matches,
        ' and Cancel publishes nothing.
        If AssociatedLocationStatus = AssociatedLocationStatus.ONLY_ONE_ASSOCIATED_LOCATION_SET_AS_DEFAULT OrElse
            ((AppUser.LoggedInUser.DefaultClinic IsNot Nothing OrElse AppUser.LoggedInUser.DefaultLocalAgency IsNot Nothing OrElse AppUser.LoggedInUser.DefaultStateAgency IsNot Nothing) AndAlso AssociatedLocationStatus <> AssociatedLocationStatus.ONLY_ONE_ASSOCIATED_LOCATION_NOT_SET_AS_DEFAULT) Then
            ' Runs before LocationContext and the selected location members are read; a context
            ' matching none of the three cases leaves SelectedLocationName unchanged.
            AppUser.GetWorkLocation()
            Select Case AppUser.LocationContext
                Case Model.LocationContext.SA
                    SelectedLocationName = AppUser.SelectedStateAgency.StateAgencyName
                Case Model.LocationContext.LA
                    SelectedLocationName = AppUser.SelectedLocalAgency.LocalAgencyName
                Case Model.LocationContext.CL
                    SelectedLocationName = AppUser.SelectedClinicLocation.ClinicName
            End Select
            ' Permissions are refreshed before the Dashboard is constructed and shown.
            SelectClinicVM.UpdateAppUserPermissions()
            Dim _DashVM As Dashboard = New Dashboard()
            navigateEvt.Publish(New NavigationPayload() With {.Destination = "Dashboard", .DataContext = _DashVM})
            SetPageIdValue = 80000
            EventService.GetEvent(Of SetPageIdEvent)().Publish(SetPageIdValue.ToString())
        ElseIf AssociatedLocationStatus = AssociatedLocationStatus.MULTIPLE_ASSOCIATED_LOCATIONS Then
            Dim SelectClinViewmodel As SelectClinicVM = New SelectClinicVM()
            navigateEvt.Publish(New NavigationPayload() With {.Destination = "SelectClinicView", .DataContext = SelectClinViewmodel})
            SetPageIdValue = 80003
            EventService.GetEvent(Of SetPageIdEvent)().Publish(SetPageIdValue.ToString())
        End If
    End Sub
#End Region
#End Region

End Class
