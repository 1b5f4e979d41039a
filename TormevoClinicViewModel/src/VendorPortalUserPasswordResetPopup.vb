''' <summary>
''' Popup that resets the password of a vendor portal user.
''' </summary>
Public Class VendorPortalUserPasswordResetPopup
    Inherits ViewModelBase

    Public Event ResetButtonPressed()
    Public Event CancelButtonPressed()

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

    ''' <summary>Resets the password of the vendor portal user of that ID.</summary>
    Public Sub New(ByVal AppUserID As Integer)
        Me.AppUserID = AppUserID
    End Sub

    ''' <summary>The vendor portal user whose password is reset.</summary>
    Public Property AppUserID As Integer
End Class
