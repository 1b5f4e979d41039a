Namespace Tormevo.Model

    ''' <summary>
    ''' Application configuration values kept on the server, by key.
    ''' </summary>
    <ServiceContract()>
    Public Interface IConfigurationDataService

        ''' <summary>The value stored for the key; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetConfigurationValue(key As String) As String

    End Interface

End Namespace
