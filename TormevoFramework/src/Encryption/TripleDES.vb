Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports Tormevo.Framework.Exceptions

Namespace Encryption

    ''' <summary>
    ''' Provides basic encryption and decryption to the framework.
    ''' </summary>
    Public NotInheritable Class TripleDES

#Region " Private Members "

        ''' <summary>
        ''' The initialization vector (IV) used by the cryptographic algorithms.
        ''' </summary>
        ''' <remarks>The IV is a commonly used cryptographic mechanism to ensure that a block of text is different from another block, even if the contents of that block are themselves identical.  An IV is repeating sequence of bytes that are used to shift the bits of the real data block, thus rendering two identical pieces of data with two different encrypted blocks.</remarks>
        Private Shared m_IV() As Byte = New Byte() {123, 55, 45, 84, 200, 5, 72, 88}

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Prevents instantiation of the class.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region " Public Shared Methods "

#Region " Encryption "

        ''' <summary>
        ''' Encrypts the content.
        ''' </summary>
        ''' <param name="Content">The content to be encrypted.</param>
        ''' <param name="Key">The encryption key to use.</param>
        ''' <returns>The encrypted content.</returns>
        Public Shared Function Encrypt(ByVal Content As String, ByVal Key As String) As String

            'Check Arguments
            If String.IsNullOrEmpty(Content) Then Throw New ArgumentException("You must provide content to be encrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to encrypt the content.")

            'Create objects
            Using ms As New MemoryStream(Content.Length * 2 - 1)
                Using tdes As New TripleDESCryptoServiceProvider

                    tdes.IV = m_IV
                    Dim pdb As New PasswordDeriveBytes(Key, New Byte() {})
                    tdes.Key = pdb.CryptDeriveKey("RC2", "MD5", 128, New Byte(7) {})
                    Using cs As New CryptoStream(ms, tdes.CreateEncryptor, CryptoStreamMode.Write)
                        ' Write bytes to ms using cs.
                        ' Flush last block.
                        Dim dataEntered(Content.Length - 1) As Byte
                        dataEntered = Encoding.GetBytes(Content, Encoding.EncodingType.UTF8)
                        cs.Write(dataEntered, 0, dataEntered.Length)
                        cs.FlushFinalBlock()
                        ' Read encrypted data from ms.
                        Dim output(ms.Length - 1) As Byte
                        ms.Position = 0

                        ms.Read(output, 0, Convert.ToInt32(ms.Length))
                        cs.Close()

                        'Return the now encrypted content
                        Return Convert.ToBase64String(output)
                    End Using

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Encrypts a byte array.
        ''' </summary>
        ''' <param name="ContentBytes">The byte array to be encrypted.</param>
        ''' <param name="Key">The encryption key to use.</param>
        ''' <returns>The encrypted content.</returns>
        Public Shared Function EncryptByteArray(ByVal ContentBytes() As Byte, ByVal Key As String) As String

            'Check Arguments
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to encrypt the content.")

            'Create objects
            Using ms As New MemoryStream(ContentBytes.Length * 2)
                Using tdes As New TripleDESCryptoServiceProvider

                    tdes.IV = m_IV
                    Dim pdb As New PasswordDeriveBytes(Key, New Byte() {})
                    tdes.Key = pdb.CryptDeriveKey("RC2", "MD5", 128, New Byte(7) {})
                    Using cs As New CryptoStream(ms, tdes.CreateEncryptor, CryptoStreamMode.Write)

                        ' Write the input data stream to the CryptoStream, forcing it through
                        ' an encrypt transformation, then flush.
                        cs.Write(ContentBytes, 0, ContentBytes.Length)
                        cs.FlushFinalBlock()

                        ' Read the output bytes from the memory stream.
                        Dim Encrypted(ms.Length - 1) As Byte
                        ms.Position = 0
                        ms.Read(Encrypted, 0, Convert.ToInt32(ms.Length))
                        cs.Close()

                        'Return the now encrypted content
                        Return Convert.ToBase64String(Encrypted)

                    End Using

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Encrypts and content and writes it to a file.
        ''' </summary>
        ''' <param name="FilePath">The path to the file where the encrypted content will be written.</param>
        ''' <param name="Content">The content to be encrypted.</param>
        ''' <param name="Key">The encryption key.</param>
        Public Shared Sub EncryptContentToFile(ByVal FilePath As String, ByVal Content As String, ByVal Key As String)

            'Check Arguments
            If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("You must provide a file path to be encrypted.")
            If String.IsNullOrEmpty(Content) Then Throw New ArgumentException("You must provide content to be encrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to encrypt the content.")

            'Call the other overload
            Dim Result As String = Encrypt(Content, Key)

            'Write it to the file
            My.Computer.FileSystem.WriteAllText(FilePath, Result, False)

        End Sub

        ''' <summary>
        ''' Encrypts the content in a file and wirtes it to a new file.
        ''' </summary>
        ''' <param name="SourceFilePath">The path to the file where the content to be encrypted is read.</param>
        ''' <param name="DestinationFilePath">The path to the file where the encrypted content will be written.</param>
        ''' <param name="Key">The encryption key.</param>
        Public Shared Sub EncryptFile(ByVal SourceFilePath As String, ByVal DestinationFilePath As String, ByVal Key As String)

            'Check Arguments
            If String.IsNullOrEmpty(SourceFilePath) Then Throw New ArgumentException("You must provide a source file path to be encrypted.")
            If String.IsNullOrEmpty(DestinationFilePath) Then Throw New ArgumentException("You must provide a destination file path to be encrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to encrypt the content.")

            'Call the other overload
            Dim Content As String = My.Computer.FileSystem.ReadAllText(SourceFilePath)
            Dim Result As String = Encrypt(Content, Key)

            'Write it to the destination file
            My.Computer.FileSystem.WriteAllText(DestinationFilePath, Result, False)

        End Sub

#End Region

#Region " Decryption "

        ''' <summary>
        ''' Decrypts encrypted content.
        ''' </summary>
        ''' <param name="EncryptedContent">The encrypted content.</param>
        ''' <param name="Key">The encryption key used to encrypt the content.</param>
        ''' <returns>The decrypted content.</returns>
        Public Shared Function Decrypt(ByVal EncryptedContent As String, ByVal Key As String) As String

            'Check Arguments
            If String.IsNullOrEmpty(EncryptedContent) Then Throw New ArgumentException("You must provide content to be decrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to decrypt the content.")

            'Exception handling required
            Try
                'Convert theencrypted data from a base-64 encoded string between 2 sides.
                Dim inputBytes() As Byte = Convert.FromBase64String(EncryptedContent)

                ' Create objects
                Using ms As New MemoryStream(EncryptedContent.Length)
                    Using tdes As New TripleDESCryptoServiceProvider

                        tdes.IV = m_IV
                        Dim pdb As New PasswordDeriveBytes(Key, New Byte() {})
                        tdes.Key = pdb.CryptDeriveKey("RC2", "MD5", 128, New Byte(7) {})
                        Using cs As New CryptoStream(ms, tdes.CreateDecryptor, CryptoStreamMode.Write)
                            ' Write the input data stream to the CryptoStream, forcing it through
                            ' a decrypt transformation, then flush.
                            cs.Write(inputBytes, 0, inputBytes.Length)
                            cs.FlushFinalBlock()

                            ' Read the output bytes from the memory stream into a string.
                            Dim output(Convert.ToInt32(ms.Length - 1)) As Byte
                            ms.Position = 0
                            ms.Read(output, 0, ms.Length)
                            cs.Close()

                            'Return the now decrypted content
                            Return System.Text.Encoding.UTF8.GetString(output)
                        End Using

                    End Using

                End Using

                'Catch cryptographic exceptions
            Catch ex As System.Security.Cryptography.CryptographicException
                Throw New DecryptionException("Decryption Failed.", ex)
            End Try

        End Function

        ''' <summary>
        ''' Decrypts encrypted content.
        ''' </summary>
        ''' <param name="EncryptedContent">The encrypted content.</param>
        ''' <param name="Key">The encryption key used to encrypt the content.</param>
        ''' <returns>The decrypted content.</returns>
        Public Shared Function DecryptToByteArray(ByVal EncryptedContent As String, ByVal Key As String) As Byte()

            'Check Arguments
            If String.IsNullOrEmpty(EncryptedContent) Then Throw New ArgumentException("You must provide content to be decrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to decrypt the content.")

            'Exception handler required
            Try
                'Convert theencrypted data from a base-64 encoded string between 2 sides.
                Dim inputBytes() As Byte = Convert.FromBase64String(EncryptedContent)

                ' Create objects
                Using ms As New MemoryStream(EncryptedContent.Length)
                    Using tdes As New TripleDESCryptoServiceProvider

                        tdes.IV = m_IV
                        Dim pdb As New PasswordDeriveBytes(Key, New Byte() {})
                        tdes.Key = pdb.CryptDeriveKey("RC2", "MD5", 128, New Byte(7) {})
                        Using cs As New CryptoStream(ms, tdes.CreateDecryptor, CryptoStreamMode.Write)

                            ' Write the input data stream to the CryptoStream, forcing it through
                            ' a decrypt transformation, then flush.
                            cs.Write(inputBytes, 0, inputBytes.Length)
                            cs.FlushFinalBlock()

                            ' Read the output bytes from the memory stream.
                            Dim output(Convert.ToInt32(ms.Length - 1)) As Byte
                            ms.Position = 0
                            ms.Read(output, 0, ms.Length)
                            cs.Close()

                            'Return the now decrypted content
                            Return output
                        End Using

                    End Using

                End Using

                'Catch exceptions
            Catch ex As System.Security.Cryptography.CryptographicException
                Throw New DecryptionException("Decryption Failed.", ex)
            End Try

        End Function

        ''' <summary>
        ''' Decrypts a file and returns it as a string.
        ''' </summary>
        ''' <param name="FilePath">The path to the file where the encrypted content is stored.</param>
        ''' <param name="Key">The encryption key.</param>
        Public Shared Function DecryptContentFromFile(ByVal FilePath As String, ByVal Key As String) As String

            'Check Arguments
            If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("You must provide a file path to be encrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to encrypt the content.")

            'Call the other overload
            Dim Content As String = My.Computer.FileSystem.ReadAllText(FilePath)
            Return Decrypt(Content, Key)

        End Function

        ''' <summary>
        ''' Decrypts the content in a source file and wirtes it to a destination file.
        ''' </summary>
        ''' <param name="SourceFilePath">The path to the source file.</param>
        ''' <param name="DestinationFilePath">The path to the destination file.</param>
        ''' <param name="Key">The encryption key.</param>
        Public Shared Sub DecryptFile(ByVal SourceFilePath As String, ByVal DestinationFilePath As String, ByVal Key As String)

            'Check Arguments
            If String.IsNullOrEmpty(SourceFilePath) Then Throw New ArgumentException("You must provide a source file path to be encrypted.")
            If String.IsNullOrEmpty(DestinationFilePath) Then Throw New ArgumentException("You must provide a destination file path to be encrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to encrypt the content.")

            'Call the other overload
            Dim Content As String = My.Computer.FileSystem.ReadAllText(SourceFilePath)
            Dim Decrypted As String = Decrypt(Content, Key)

            'Write it to the destination file
            My.Computer.FileSystem.WriteAllText(DestinationFilePath, Decrypted, False)
        End Sub

#End Region

#End Region

    End Class
End Namespace
