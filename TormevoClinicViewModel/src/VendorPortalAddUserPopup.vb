''' <summary>
''' Popup that adds a vendor portal user for a vendor or corporation.
''' </summary>
Public Class VendorPortalAddUserPopup
    Inherits ViewModelBase

    Public Event AddUserButtonPressed()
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

    ''' <summary>Adds a vendor portal user for that vendor or corporation (whichever is given).</summary>
    Public Sub New(ByVal VendorID As Integer?, ByVal VendorParentID As Integer?)
        Me.VendorID = VendorID
        Me.VendorParentID = VendorParentID
    End Sub

    ''' <summary>The vendor the new user belongs to; Nothing for a corporation's user.</summary>
    Public Property VendorID As Integer?
    ''' <summary>The corporation the new user belongs to; Nothing for a vendor's user.</summary>
    Public Property VendorParentID As Integer?
End Class
