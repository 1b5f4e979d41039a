Namespace DocumentGenerationDataService
    ''' <summary>
    ''' WCF client of the document generation data service, at the data services address
    ''' (appSettings DataServicesAddress) as the model's wrappers reach it. The endpoint
    ''' configuration name, when given, only names the endpoint.
    ''' </summary>
    Public Class DocumentGenerationDataServiceClient
        Inherits System.ServiceModel.ClientBase(Of Global.Tormevo.Model.IDocumentGenerationDataService)
        Implements Global.Tormevo.Model.IDocumentGenerationDataService

        Public Sub New()
            MyBase.New(Global.Tormevo.ProxyService.ProxyServicesManager.CreateBinding(),
                       New System.ServiceModel.EndpointAddress(New Uri(Global.Tormevo.ProxyService.ProxyServicesManager.ServicesAddress, "DocumentGenerationService")))
        End Sub

        Public Sub New(EndpointConfigurationName As String)
            Me.New()
            Endpoint.Name = EndpointConfigurationName
        End Sub

        Public Function DownloadWordTemplate(FileName As String) As Byte() Implements Global.Tormevo.Model.IDocumentGenerationDataService.DownloadWordTemplate
            Return Channel.DownloadWordTemplate(FileName)
        End Function

        Public Function UploadWordTemplate(Content As Byte(), FileName As String) As Boolean Implements Global.Tormevo.Model.IDocumentGenerationDataService.UploadWordTemplate
            Return Channel.UploadWordTemplate(Content, FileName)
        End Function

        Public Function GeneratePDFFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As Byte() Implements Global.Tormevo.Model.IDocumentGenerationDataService.GeneratePDFFromWord
            Return Channel.GeneratePDFFromWord(TemplateLocation, DataDictionary)
        End Function

        Public Function GenerateTextFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As String Implements Global.Tormevo.Model.IDocumentGenerationDataService.GenerateTextFromWord
            Return Channel.GenerateTextFromWord(TemplateLocation, DataDictionary)
        End Function
    End Class
End Namespace
