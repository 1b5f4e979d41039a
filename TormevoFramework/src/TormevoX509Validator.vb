Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' Decides whether a TLS server certificate is accepted. A result with no policy errors passes. A
''' name mismatch on its own passes when the issuer contains a fixed name. Chain errors pass only if
''' every chain status is NoError, except that UntrustedRoot is ignored on a certificate whose
''' subject equals its issuer.
''' </summary>
Public Class TormevoX509Validator

    Public Shared Function CertificateValidationCallBack(sender As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) As Boolean

        If sslPolicyErrors = SslPolicyErrors.None Then Return True

        If (sslPolicyErrors And SslPolicyErrors.RemoteCertificateNameMismatch) <> 0 Then

            Dim name As String = "TormevoServicesSelfCertificate"
            ' The equality test means a name mismatch combined with any other error is not
            ' accepted by this branch.
            If certificate.Issuer.Contains(name) AndAlso sslPolicyErrors = SslPolicyErrors.RemoteCertificateNameMismatch Then
                Return True
            End If
        End If
        If (sslPolicyErrors And SslPolicyErrors.RemoteCertificateChainErrors) <> 0 Then

            ' When the chain or its status list is missing, the chain-error case falls through to
            ' rejection.
            If chain IsNot Nothing AndAlso chain.ChainStatus IsNot Nothing Then
                For Each status In chain.ChainStatus
                    If (certificate.Subject = certificate.Issuer) AndAlso (status.Status = X509ChainStatusFlags.UntrustedRoot) Then
                        'Self signed certificates with orrupt or invalid time values will cause the untrusted error
                    Else
                        If status.Status <> X509ChainStatusFlags.NoError Then Return False
                    End If
                Next
                Return True
            End If
        End If
        Return False
    End Function
End Class
