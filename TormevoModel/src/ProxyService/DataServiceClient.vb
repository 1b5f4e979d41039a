Namespace Tormevo.ProxyService

    ''' <summary>
    ''' WCF client of one data-service contract; Service is its channel.
    ''' </summary>
    Public Class DataServiceClient(Of T As Class)
        Inherits ClientBase(Of T)

        Public Sub New(Binding As Channels.Binding, Address As EndpointAddress)
            MyBase.New(Binding, Address)
        End Sub

        Public ReadOnly Property Service As T
            Get
                Return Channel
            End Get
        End Property

    End Class

End Namespace
