Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Makes the WCF clients of the data services. Each service is reached at the services address
    ''' (appSettings DataServicesAddress, e.g. http://localhost:8731/TormevoServices/) followed by
    ''' its name (VersioningService, LoginService, ...); while offline the host is the offline
    ''' server's.
    ''' </summary>
    Public NotInheritable Class ProxyServicesManager

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ServicesAddress As Uri
            Get
                Dim address As New UriBuilder(System.Configuration.ConfigurationManager.AppSettings("DataServicesAddress"))
                If Not DisconnectedParameters.Online AndAlso DisconnectedParameters.IsConfiguredToUseOfflineServer Then
                    address.Host = DisconnectedParameters.OfflineServerName
                End If
                Return address.Uri
            End Get
        End Property

        ''' <summary>The binding both sides use: plain HTTP, with room for files and reports in the messages.</summary>
        Public Shared Function CreateBinding() As BasicHttpBinding
            Return New BasicHttpBinding With {
                .MaxReceivedMessageSize = Integer.MaxValue,
                .ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max}
        End Function

        Public Shared Function CreateClient(Of T As Class)(ServiceName As String) As DataServiceClient(Of T)
            Dim client As New DataServiceClient(Of T)(CreateBinding(), New EndpointAddress(New Uri(ServicesAddress, ServiceName)))
            KeepObjectReferences(client.Endpoint)
            Return client
        End Function

        ''' <summary>
        ''' Has both sides of the endpoint send each record once and point at it again where the graph
        ''' meets it again (as IsReference does), so records that hold each other (an individual and
        ''' its application) are sent whole.
        ''' </summary>
        Public Shared Sub KeepObjectReferences(Endpoint As Description.ServiceEndpoint)
            For Each operation In Endpoint.Contract.Operations
                operation.Behaviors.Remove(Of Description.DataContractSerializerOperationBehavior)()
                operation.Behaviors.Add(New ReferenceKeepingBehavior(operation))
            Next
        End Sub

        Private Class ReferenceKeepingBehavior
            Inherits Description.DataContractSerializerOperationBehavior

            Public Sub New(Operation As Description.OperationDescription)
                MyBase.New(Operation)
            End Sub

            Public Overrides Function CreateSerializer(Type As Type, Name As String, Ns As String, KnownTypes As IList(Of Type)) As XmlObjectSerializer
                Return New DataContractSerializer(Type, Name, Ns, KnownTypes, Integer.MaxValue, False, True, Nothing)
            End Function

            Public Overrides Function CreateSerializer(Type As Type, Name As Xml.XmlDictionaryString, Ns As Xml.XmlDictionaryString, KnownTypes As IList(Of Type)) As XmlObjectSerializer
                Return New DataContractSerializer(Type, Name, Ns, KnownTypes, Integer.MaxValue, False, True, Nothing)
            End Function
        End Class

    End Class

End Namespace
