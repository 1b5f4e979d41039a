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
            Return New DataServiceClient(Of T)(CreateBinding(), New EndpointAddress(New Uri(ServicesAddress, ServiceName)))
        End Function

    End Class

End Namespace
