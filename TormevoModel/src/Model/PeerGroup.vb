Namespace Tormevo.Model
    ''' <summary>
    ''' Peer Group record, as the view models read it.
    ''' </summary>
    Public Class PeerGroup
        Inherits ModelBase

        Public Property Name As String
        Public Property Inactive As Boolean
    End Class
End Namespace
