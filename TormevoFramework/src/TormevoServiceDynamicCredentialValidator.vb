Imports System.IdentityModel.Selectors
Imports System.Configuration
Imports System.Runtime.Caching
Imports System.ServiceModel

''' <summary>
''' Validates WCF credentials where the password is a doubly encrypted token of three
''' comma-separated fields: a base time, a middle field this code never reads, and the username. A
''' password that passes is cached, so repeat calls skip decryption and the expiry checks.
''' </summary>
Public Class TormevoServiceDynamicCredentialValidator
    Inherits UserNamePasswordValidator

    Public Shared Property TimeOut As Integer

    ''' <summary>
    ''' TimeOut is in minutes and is read once per AppDomain from the SessionTokenExpiration
    ''' setting. A missing or non-integer value falls back to 480, which is eight hours.
    ''' </summary>
    Shared Sub New()
        Dim EncryptionKey As String = ConfigurationManager.AppSettings("SessionTokenExpiration")
        If String.IsNullOrEmpty(EncryptionKey) OrElse Not Integer.TryParse(EncryptionKey, TimeOut) Then TimeOut = 480
    End Sub

    Private appConfigPublicKey As String = "<app-config-key>"
    Private transferPublicKey As String = "<transfer-key>"

    Public Overrides Sub Validate(ByVal userName As String, ByVal password As String)
        Dim EncryptionKey As String = ConfigurationManager.AppSettings("TormevoSecureServiceEncryptionKey")

        '. Get decrypted information
        Dim decryptedUserName As String = CommonUtility.GetDecryptedQueryString(userName, transferPublicKey)

        'check in cache 
        Dim cachedUserName As String = TryCast(MemoryCache.Default.Get(password), String)
        ' The raw password string is the cache key. On a hit, the only check is that the decrypted
        ' username equals the one stored when that token first passed.
        If cachedUserName IsNot Nothing Then
            If Not decryptedUserName.Equals(cachedUserName) Then
                Throw New FaultException("Invalid user name")
            End If
        Else
            Dim decryptedPassword As String = CommonUtility.GetDecryptedQueryString(password, transferPublicKey)
            ' The token is decrypted twice with the same key, so clients must encrypt it twice.
            decryptedPassword = CommonUtility.GetDecryptedQueryString(decryptedPassword, transferPublicKey)

            'split time [0] and hash [1]
            Dim passwordTokens = Split(decryptedPassword, ",")
            ' Exactly three fields are required. A username containing a comma would raise the
            ' count and fail here.
            If passwordTokens.Count <> 3 Then Throw New FaultException("Invalid security token format")

            If Not decryptedUserName.Equals(passwordTokens(2)) Then
                Throw New FaultException("Invalid user name")
            End If

            '. check expiration time
            Dim expirationDate As DateTime
            If DateTime.TryParse(passwordTokens(0), expirationDate) = False Then
                Throw New FaultException(String.Format("Invalid date time format of security token expiration date{0}Token: {1}{2}DateTime: {3}", vbNewLine, decryptedPassword, vbNewLine, DateTime.Now))
            Else
                ' The token time plus TimeOut must not be earlier than UtcNow. For example, a time
                ' of 10:00 with TimeOut 480 passes until 18:00 UTC. The parsed time is compared as
                ' if it were UTC.
                If DateTime.Compare(expirationDate.AddMinutes(TimeOut), DateTime.UtcNow) < 0 Then
                    Throw New FaultException("Security token expired")
                End If

                ' The cache entry expires at the earlier of two times: the token's own expiry
                ' (built from ticks with a zero offset, so it is read as UTC) or now plus TimeOut.
                ' This way a cached password never outlives its token.
                Dim tokenExpiration As New DateTimeOffset(expirationDate.AddMinutes(TimeOut).Ticks, TimeSpan.Zero)
                Dim cacheExpiration As DateTimeOffset = DateTimeOffset.Now.AddMinutes(TimeOut)
                If tokenExpiration < cacheExpiration Then cacheExpiration = tokenExpiration

                ' MemoryCache.Add leaves an existing entry for the same key untouched.
                MemoryCache.Default.Add(password, decryptedUserName, cacheExpiration)
            End If

        End If
    End Sub
End Class

''' <summary>
''' Accepts only when the username and password, each decrypted with the
''' TormevoToHisSecureServiceEncryptionKey setting, equal the configured username and password
''' settings.
''' </summary>
Public Class TormevoToHisServiceCredentialValidator
    Inherits UserNamePasswordValidator

    Public Overrides Sub Validate(ByVal userName As String, ByVal password As String)
        Dim EncryptionKey As String = ConfigurationManager.AppSettings("TormevoToHisSecureServiceEncryptionKey")
        Dim myTestUsername = ConfigurationManager.AppSettings("TormevoToHisSecureServiceUsername")
        Dim myTestPassword = ConfigurationManager.AppSettings("TormevoToHisSecureServicePassword")

        '. get unencrypted values
        Dim decryptedUserName As String = CommonUtility.GetDecryptedQueryString(userName, EncryptionKey)
        Dim decryptedPassword As String = CommonUtility.GetDecryptedQueryString(password, EncryptionKey)

        '. Make sure our decrypted values match the ones in the web.config
        If Not myTestUsername = decryptedUserName OrElse Not myTestPassword = decryptedPassword Then
            Throw New Exception("Message from invalid user")
        End If
    End Sub

End Class

''' <summary>
''' Rebuilds "username;password" from the decrypted credentials, encrypts it with the app-config
''' key, and compares the result to the TormevoSecureServiceEncryptionKey setting. That setting must
''' therefore hold the encrypted form of exactly one credential pair.
''' </summary>
Public Class TormevoServiceCredentialValidator
    Inherits UserNamePasswordValidator

    Private appConfigPublicKey As String = "<app-config-key>"
    Private transferPublicKey As String = "<transfer-key>"

    Public Overrides Sub Validate(ByVal userName As String, ByVal password As String)
        Dim EncryptionKey As String = ConfigurationManager.AppSettings("TormevoSecureServiceEncryptionKey")

        '. Get decrypted information
        Dim decryptedUserName As String = CommonUtility.GetDecryptedQueryString(userName, transferPublicKey)
        Dim decryptedPassword As String = CommonUtility.GetDecryptedQueryString(password, transferPublicKey)

        '. Concatenate the credentials and encrypt them using the persistent AppConfig key. This is needed because 
        '.   having a persistence in a file gives an opportunity for a smart user to change their credentials to 
        '.   match the built in credentials. This is the same thing done when storing logins in the DB.
        Dim concat As String = decryptedUserName & ";" & decryptedPassword
        ' The comparison below only succeeds if GetEncryptedQueryString gives the same output
        ' every time for the same input and key.
        Dim password_persistent_key As String = CommonUtility.GetEncryptedQueryString(concat, appConfigPublicKey)

        '. Make sure our decrypted values match the ones in the web.config
        If password_persistent_key <> EncryptionKey Then
            Throw New FaultException("Message from invalid user")
        End If
    End Sub

End Class
