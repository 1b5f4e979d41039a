Imports System.Net

Namespace Http

    Public Class UrlValidation

        ''' <summary>
        ''' url must not be Nothing, because ToLower runs before the Try.
        ''' </summary>
        Public Function ValidateUrl(url As String) As Boolean

            ' The prefix check ignores case. Other input without a scheme makes WebRequest.Create
            ' throw, which is caught and gives False.
            If url.ToLower().StartsWith("www.") Then
                url = "http://" + url
            End If
            Dim request As HttpWebRequest
            Dim response As HttpWebResponse = Nothing
            Try
                request = CType(WebRequest.Create(url), HttpWebRequest)
                ' GetResponse throws on error status codes, so 4xx and 5xx replies also return
                ' False.
                response = CType(request.GetResponse(), HttpWebResponse)
                Return True
            Catch ex As Exception
                Dim webEx As WebException = TryCast(ex, WebException)
                ' A 4xx or 5xx reply arrives as a WebException that carries the response, which is
                ' closed here to release its connection.
                If webEx IsNot Nothing AndAlso webEx.Response IsNot Nothing Then
                    webEx.Response.Close()
                End If
                Return False
            Finally
                ' Closes the response that the success path returned.
                If response IsNot Nothing Then
                    response.Close()
                End If
            End Try
        End Function

    End Class
End Namespace
