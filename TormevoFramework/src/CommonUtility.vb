''' <summary>
''' Shared helpers used across services and screens: query-string tokens and time pick lists.
''' </summary>
Public NotInheritable Class CommonUtility

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Encrypts Content with Key (Rijndael) and escapes the Base64 text so it can travel in a
    ''' query string or a credential.
    ''' </summary>
    Public Shared Function GetEncryptedQueryString(Content As String, Key As String) As String
        Return Uri.EscapeDataString(Encryption.Rijndael.Encrypt(Content, Key))
    End Function

    ''' <summary>
    ''' Reverses GetEncryptedQueryString. A wrong key throws DecryptionException.
    ''' </summary>
    Public Shared Function GetDecryptedQueryString(EncryptedContent As String, Key As String) As String
        Return Encryption.Rijndael.Decrypt(Uri.UnescapeDataString(EncryptedContent), Key)
    End Function

    ''' <summary>
    ''' Times of day from StartTime to EndTime inclusive, Interval apart, for time pick lists.
    ''' </summary>
    Public Shared Function GetTimeValuesIn24HrFormat(StartTime As TimeSpan, EndTime As TimeSpan, Interval As TimeSpan) As List(Of TimeSpan?)
        If Interval <= TimeSpan.Zero Then Throw New ArgumentOutOfRangeException("Interval", "Interval must be positive.")
        Dim Values As New List(Of TimeSpan?)
        Dim Value As TimeSpan = StartTime
        While Value <= EndTime
            Values.Add(Value)
            Value = Value.Add(Interval)
        End While
        Return Values
    End Function

    ''' <summary>
    ''' The whole day in quarter hours.
    ''' </summary>
    Public Shared ReadOnly Property DefaultTimeValues As List(Of TimeSpan?)
        Get
            Return GetTimeValuesIn24HrFormat(TimeSpan.Zero, New TimeSpan(23, 59, 59), TimeSpan.FromMinutes(15))
        End Get
    End Property

End Class
