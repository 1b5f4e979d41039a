Imports System.ServiceModel

' The WCF clients the screens create themselves, under the names of the service references they
' were made from. Each reaches its service as the model's wrappers do (ProxyServicesManager: the
' services address followed by the service's name); the endpoint configuration name a screen
' passes names the binding of the original service reference and is not needed to find it.

Namespace DocumentGenerationDataService

    ''' <summary>Client of the document generation data service (Word templates and the documents filled from them).</summary>
    Public Class DocumentGenerationDataServiceClient
        Inherits DataServiceClient(Of Model.IDocumentGenerationDataService)
        Implements Model.IDocumentGenerationDataService

        Public Sub New()
            MyBase.New(ProxyServicesManager.CreateBinding(), New EndpointAddress(New Uri(ProxyServicesManager.ServicesAddress, "DocumentGenerationService")))
        End Sub

        Public Sub New(EndpointConfigurationName As String)
            Me.New()
        End Sub

        Public Function DownloadWordTemplate(FileName As String) As Byte() Implements Model.IDocumentGenerationDataService.DownloadWordTemplate
            Return Channel.DownloadWordTemplate(FileName)
        End Function

        Public Function UploadWordTemplate(Content As Byte(), FileName As String) As Boolean Implements Model.IDocumentGenerationDataService.UploadWordTemplate
            Return Channel.UploadWordTemplate(Content, FileName)
        End Function

        Public Function GeneratePDFFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As Byte() Implements Model.IDocumentGenerationDataService.GeneratePDFFromWord
            Return Channel.GeneratePDFFromWord(TemplateLocation, DataDictionary)
        End Function

        Public Function GenerateTextFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As String Implements Model.IDocumentGenerationDataService.GenerateTextFromWord
            Return Channel.GenerateTextFromWord(TemplateLocation, DataDictionary)
        End Function

    End Class

End Namespace

Namespace SyncService

    ''' <summary>Client of the data-sync service (checking clinics out to an offline server and back in).</summary>
    Public Class SyncServiceClient
        Inherits DataServiceClient(Of Model.IDataSyncDataService)

        Public Sub New()
            MyBase.New(ProxyServicesManager.CreateBinding(), New EndpointAddress(New Uri(ProxyServicesManager.ServicesAddress, "DataSyncService")))
        End Sub

    End Class

End Namespace
