''' <summary>
''' Popup that defines a vendor peer group.
''' </summary>
Public Class DefinePeerGroup
    Inherits ViewModelBase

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

    ''' <summary>Defines a new peer group of the name typed on the peer groups screen.</summary>
    Public Sub New(ByVal Name As String)
        Me.New(New Model.PeerGroup With {.Name = Name})
    End Sub

    ''' <summary>Edits that peer group.</summary>
    Public Sub New(ByVal PeerGroup As Model.PeerGroup)
        Me.PeerGroup = PeerGroup
    End Sub

    ''' <summary>The peer group defined or edited here.</summary>
    Public Property PeerGroup As Model.PeerGroup
End Class
