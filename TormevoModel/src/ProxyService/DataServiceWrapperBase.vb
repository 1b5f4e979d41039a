Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Holds the WCF client m_Svc of a data-service wrapper and re-creates it when the last call
    ''' left its channel faulted.
    ''' </summary>
    Public MustInherit Class DataServiceWrapperBase(Of T As Class)
        Implements IDisposable

        Private ReadOnly m_ServiceName As String
        Protected m_Svc As DataServiceClient(Of T)

        Protected Sub New(ServiceName As String)
            m_ServiceName = ServiceName
            CreateServiceClient()
        End Sub

        Protected Sub CreateServiceClient()
            m_Svc = ProxyServicesManager.CreateClient(Of T)(m_ServiceName)
        End Sub

        ''' <summary>The channel every operation goes through.</summary>
        Protected ReadOnly Property Service As T
            Get
                If m_Svc.InnerChannel.State = CommunicationState.Faulted Then
                    CreateServiceClient()
                End If
                Return m_Svc.Service
            End Get
        End Property

        ''' <summary>Drops the client's connection.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            m_Svc.Abort()
        End Sub

    End Class

End Namespace
