Namespace Tormevo.Model

    ''' <summary>
    ''' Looks addresses up in the geocoding service named by the GeocodeAddress setting (its URL up to
    ''' the address, e.g. http://localhost:8090/geocode/xml?address=).
    ''' </summary>
    Public NotInheritable Class GeoCoder

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The service's XML answer for the address (status, and the location found); Nothing when
        ''' no service is set up or it cannot be reached.
        ''' </summary>
        Public Shared Function GetGeocodeData(Address As String) As XDocument
            Dim endpoint As String = System.Configuration.ConfigurationManager.AppSettings("GeocodeAddress")
            If String.IsNullOrEmpty(endpoint) Then Return Nothing
            Try
                Return XDocument.Load(endpoint & Uri.EscapeDataString(Address))
            Catch ex As Net.WebException
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
