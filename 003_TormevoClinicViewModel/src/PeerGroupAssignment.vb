''' <summary>
''' Screen of the "Determine Peer Group" authorization step: assigning the current vendor to a
''' peer group.
''' </summary>
Public Class PeerGroupAssignment
    Inherits ViewModelBase

    Private m_AuthorizationStep As VendorAuthorizationStep
    ''' <summary>The authorization step the assignment completes.</summary>
    Public Property AuthorizationStep As VendorAuthorizationStep
        Get
            Return m_AuthorizationStep
        End Get
        Set(ByVal value As VendorAuthorizationStep)
            m_AuthorizationStep = value
            RaisePropertyChanged("AuthorizationStep")
        End Set
    End Property

End Class
