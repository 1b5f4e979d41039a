Namespace Tormevo.Model

    ''' <summary>
    ''' The Word templates of the communications and the documents filled from them.
    ''' </summary>
    <ServiceContract()>
    Public Interface IDocumentGenerationDataService

        ''' <summary>The stored template of that name; Nothing when there is none.</summary>
        <OperationContract()>
        Function DownloadWordTemplate(FileName As String) As Byte()

        ''' <summary>Stores the template under that name, replacing one of the same name.</summary>
        <OperationContract()>
        Function UploadWordTemplate(Content As Byte(), FileName As String) As Boolean

        ''' <summary>Fills the template's placeholders (the dictionary's keys) with their values and returns it as PDF.</summary>
        <OperationContract()>
        Function GeneratePDFFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As Byte()

        ''' <summary>Fills the template's placeholders (the dictionary's keys) with their values and returns its text.</summary>
        <OperationContract()>
        Function GenerateTextFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As String

    End Interface

End Namespace
