' Lets the user enter or edit the video meeting link for one appointment. Saving does not persist
' anything: it builds a TelehealthMeetingLink and raises OnTelehealthVideoLinkSave for a listener
' to store it. The appointment constructor preloads any existing link. SelectedAppointment must be
' set before saving, because its ID goes into the new record.
Imports Tormevo.Model
Imports System.Windows.Input
Imports Tormevo.Framework

Public Class TelehealthPortalVideoLinkPopup : Inherits ViewModelBase

    Public Event OnTelehealthVideoLinkSave(NewLink As TelehealthMeetingLink)

    ''' <summary>
    ''' A new RelayCommand is created on every read of this property.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SaveVideoLinkCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Close popup (save handled by parent VM)
    ''' </summary>
    Private Sub OnSave(param As Object)
        ' The Finally block closes the popup whether validation fails, the save succeeds, or an
        ' exception occurs. Any exception still propagates to the caller.
        Try
            'Just close popup (save handled by parent vm)
            If Me.IsValid Then

                'Auto-add https if missing scheme
                If TelehealthVideoLink IsNot Nothing AndAlso TelehealthVideoLink.Trim.Count > 10 AndAlso Not TelehealthVideoLink.Contains("https://") AndAlso Not TelehealthVideoLink.Contains("http://") Then
                    TelehealthVideoLink = "https://" & TelehealthVideoLink
                End If

                'Create new item and pass back to VM
                Dim newMeetingLink As New TelehealthMeetingLink With {.MeetingLink = TelehealthVideoLink, .AppointmentID = SelectedAppointment.ID, .CreatedByAppUserID = AppUser.LoggedInUserID, .CreatedDate = TormevoDateTime.Now, .LastModifiedDate = TormevoDateTime.Now, .LastModifiedByAppUserID = AppUser.LoggedInUserID}
                ' Listeners receive the unsaved record. Both the created and modified stamps use
                ' the same user and current time.
                RaiseEvent OnTelehealthVideoLinkSave(newMeetingLink)

                'Close popup
                Me.OnCancel(Nothing)
            End If
        Finally
            ClosePopup()
        End Try

    End Sub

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

    Private m_SelectedAppointment As Model.Appointment
    Public Property SelectedAppointment() As Model.Appointment
        Get
            Return m_SelectedAppointment
        End Get
        Set(ByVal value As Model.Appointment)
            m_SelectedAppointment = value
            RaisePropertyChanged("SelectedAppointment")
        End Set
    End Property

    Private m_TelehealthVideoLink As String
    Public Property TelehealthVideoLink() As String
        Get
            Return m_TelehealthVideoLink
        End Get
        Set(ByVal value As String)
            m_TelehealthVideoLink = value
            RaisePropertyChanged("TelehealthVideoLink")
        End Set
    End Property

    Public Sub New(_Appointment As Model.Appointment)
        Me.SelectedAppointment = _Appointment
        ' The link is read from the portal data for the appointment's ID, which means the
        ' appointment must not be Nothing.
        Me.TelehealthVideoLink = TelehealthPortalData.GetTelehealthGoogleMeetLink(Me.SelectedAppointment.ID)
        RaisePropertyChanged("TelehealthLink")
    End Sub

    Public Sub New()
        ' This constructor leaves SelectedAppointment and the link unset.
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Close popup
    ''' </summary>
    Private Sub OnCancel(ByVal Obj As Object)
        Me.ShowPopup = False
    End Sub

    ''' <summary>
    ''' Helper function to close popup
    ''' </summary>
    Private Sub ClosePopup()
        Me.ShowPopup = False
    End Sub

End Class
