' Wraps a PeerGroup for read-only display. It exposes the ID and name, plus a combined "ID - Name"
' label under two property names. The constructor rejects Nothing, so the getters can use the
' model without null checks.
Imports Tormevo.Model
Public Class PeerGroupNameVM
    Inherits ViewModelBase

#Region "Private Members"
    Private m_PeerGroupNameModel As PeerGroup
#End Region

#Region "Properties"
    Public ReadOnly Property PeerGroupModel() As PeerGroup
        Get
            Return m_PeerGroupNameModel
        End Get
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_PeerGroupNameModel.ID
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            ' Builds the same text as PeerGroupNameAndID; for example, ID 12 with name "North"
            ' gives "12 - North".
            Return m_PeerGroupNameModel.ID.ToString() & " - " & m_PeerGroupNameModel.Name
        End Get
    End Property

    Public ReadOnly Property PeerGroupNameAndID() As String
        Get
            Return m_PeerGroupNameModel.ID.ToString() & " - " & m_PeerGroupNameModel.Name
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_PeerGroupNameModel.Name
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal peerGroupObj As Model.PeerGroup)
        ' Fails fast here so a missing model is reported at construction, not on a later property
        ' read.
        If peerGroupObj Is Nothing Then
            Throw New ArgumentNullException("peerGroupObj")
        End If

        m_PeerGroupNameModel = peerGroupObj
    End Sub
#End Region

End Class
