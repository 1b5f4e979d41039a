Namespace Tormevo.Model
    ''' <summary>
    ''' Finds where an address is through the geocoding service named by the GeocodeServiceUrl
    ''' setting (a URL with {0} for the address; by default on this machine). Its XML answer
    ''' carries a status ("OK" when found) and the location's lat and lng.
    ''' </summary>
    Public NotInheritable Class GeoCoder

        Private Sub New()
        End Sub

        ''' <summary>The service's answer for the address; Nothing when the service can't be reached or answers no XML.</summary>
        Public Shared Function GetGeocodeData(Address As String) As XDocument
            Dim UrlFormat = If(System.Configuration.ConfigurationManager.AppSettings("GeocodeServiceUrl"), "http://localhost/geocode/xml?address={0}")
            Try
                Return XDocument.Load(String.Format(UrlFormat, Uri.EscapeDataString(Address)))
            Catch ex As Exception When TypeOf ex Is Net.WebException OrElse TypeOf ex Is Xml.XmlException
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
