Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the document generation data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class DocumentGenerationDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IDocumentGenerationDataService)
        Implements Model.IDocumentGenerationDataService

        ''' <summary>
        ''' The base constructor creates the client for "DocumentGenerationService" at once, so
        ''' every method below already has a channel to call through.
        ''' </summary>
        Public Sub New()
            MyBase.New("DocumentGenerationService")
        End Sub

        Public Function DownloadWordTemplate(FileName As String) As Byte() Implements Model.IDocumentGenerationDataService.DownloadWordTemplate
            ' The template comes back as raw bytes from the service; this wrapper neither caches
            ' nor inspects them.
            Return Service.DownloadWordTemplate(FileName)
        End Function

        Public Function UploadWordTemplate(Content As Byte(), FileName As String) As Boolean Implements Model.IDocumentGenerationDataService.UploadWordTemplate
            ' The Boolean is the service's own answer; a channel failure throws instead of
            ' producing False.
            Return Service.UploadWordTemplate(Content, FileName)
        End Function

        Public Function GeneratePDFFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As Byte() Implements Model.IDocumentGenerationDataService.GeneratePDFFromWord
            ' DataDictionary is sent whole along with the template location, with keys and values
            ' unchanged, and the PDF comes back as a Byte array.
            Return Service.GeneratePDFFromWord(TemplateLocation, DataDictionary)
        End Function

        Public Function GenerateTextFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As String Implements Model.IDocumentGenerationDataService.GenerateTextFromWord
            ' Takes the same inputs as GeneratePDFFromWord, but the service returns the merged
            ' result as a String.
            Return Service.GenerateTextFromWord(TemplateLocation, DataDictionary)
        End Function

    End Class

End Namespace
