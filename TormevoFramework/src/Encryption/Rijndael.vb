Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports Tormevo.Framework.Exceptions

Namespace Encryption

    ''' <summary>
    ''' Provides basic encryption and decryption to the framework.
    ''' </summary>
    ''' <remarks>***NOTE*** NEVER USE THIS LIBRARY FOR ANYTHING EXTREMELY SENSITIVE AS IT IS NOT VERY SECURE.  USE FOR UI ITEMS WHERE YOU DO NOT WANT REGULAR PEOPLE TO BE ABLE TO CHECK OUT VALUES, I.E. PASSWORD IN A CONFIG FILE.</remarks>
    Public NotInheritable Class Rijndael

#Region " Private Members "

        ''' <summary>
        ''' The initialization vector (IV) used by the cryptographic algorithms.
        ''' </summary>
        ''' <remarks>The IV is a commonly used cryptographic mechanism to ensure that a block of text is different from another block, even if the contents of that block are themselves identical.  An IV is repeating sequence of bytes that are used to shift the bits of the real data block, thus rendering two identical pieces of data with two different encrypted blocks.</remarks>
        Private Shared m_IVBytes() As Byte = New Byte() {12, 21, 110, 41, 124, 54, 112, 239, 25, 191, 4, 178, 194, 21, 222, 162}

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
        ''' <param name="Key">The encryption key to be used.</param>
        ''' <returns>The encrypted content.</returns>
        ''' <remarks>***NOTE*** NEVER USE THIS LIBRARY FOR ANYTHING EXTREMELY SENSITIVE AS IT IS NOT VERY SECURE.  USE FOR UI ITEMS WHERE YOU DO NOT WANT REGULAR PEOPLE TO BE ABLE TO CHECK OUT VALUES, I.E. PASSWORD IN A CONFIG FILE.</remarks>
        Public Shared Function Encrypt(ByVal Content As String, ByVal Key As String) As String

            'Check Arguments
            If String.IsNullOrEmpty(Content) Then Throw New ArgumentException("You must provide content to be encrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to encrypt the content.")

            'Create objects
            Dim contentBytes() As Byte
            Dim keyBytes() As Byte
            Dim encryptedContentBytes() As Byte

            Dim rijndael As RijndaelManaged = New RijndaelManaged

            Content = Content.Replace(vbNullChar, String.Empty)
            contentBytes = System.Text.Encoding.UTF8.GetBytes(Content.ToCharArray)
            If Key.Length > 32 Then Key = Key.Substring(0, 32)
            Key = Key.PadRight(32, "X"c)
            keyBytes = System.Text.Encoding.ASCII.GetBytes(Key.ToCharArray)

            Using scrambledContent As MemoryStream = New MemoryStream
                Using cs As CryptoStream = New CryptoStream(scrambledContent, rijndael.CreateEncryptor(keyBytes, m_IVBytes), CryptoStreamMode.Write)
                    cs.Write(contentBytes, 0, contentBytes.Length)
                    cs.FlushFinalBlock()
                    encryptedContentBytes = scrambledContent.ToArray
                    scrambledContent.Close()
                    cs.Close()
                End Using
            End Using

            Return Convert.ToBase64String(encryptedContentBytes)

        End Function

        ''' <summary>
        ''' Encrypts and content and writes it to a file.
        ''' </summary>
        ''' <param name="FilePath">The path to the file where the encrypted content will be written.</param>
        ''' <param name="Content">The content to be encrypted.</param>
        ''' <param name="Key">The encryption key.</param>
        ''' <remarks>***NOTE*** NEVER USE THIS LIBRARY FOR ANYTHING EXTREMELY SENSITIVE AS IT IS NOT VERY SECURE.  USE FOR UI ITEMS WHERE YOU DO NOT WANT REGULAR PEOPLE TO BE ABLE TO CHECK OUT VALUES, I.E. PASSWORD IN A CONFIG FILE.</remarks>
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
        ''' <remarks>***NOTE*** NEVER USE THIS LIBRARY FOR ANYTHING EXTREMELY SENSITIVE AS IT IS NOT VERY SECURE.  USE FOR UI ITEMS WHERE YOU DO NOT WANT REGULAR PEOPLE TO BE ABLE TO CHECK OUT VALUES, I.E. PASSWORD IN A CONFIG FILE.</remarks>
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
        ''' <remarks>***NOTE*** NEVER USE THIS LIBRARY FOR ANYTHING EXTREMELY SENSITIVE AS IT IS NOT VERY SECURE.  USE FOR UI ITEMS WHERE YOU DO NOT WANT REGULAR PEOPLE TO BE ABLE TO CHECK OUT VALUES, I.E. PASSWORD IN A CONFIG FILE.</remarks>
        Public Shared Function Decrypt(ByVal EncryptedContent As String, ByVal Key As String) As String

            'Check Arguments
            If String.IsNullOrEmpty(EncryptedContent) Then Throw New ArgumentException("You must provide content to be decrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to decrypt the content.")

            'Create objects
            Dim scrambledContentBytes() As Byte
            Dim contentBytes() As Byte
            Dim keyBytes() As Byte
            Dim rijndael As RijndaelManaged = New RijndaelManaged
            scrambledContentBytes = Convert.FromBase64String(EncryptedContent)
            If Key.Length > 32 Then Key = Key.Substring(0, 32)
            Key = Key.PadRight(32, "X"c)
            keyBytes = System.Text.Encoding.ASCII.GetBytes(Key.ToCharArray)
            contentBytes = New Byte((scrambledContentBytes.Length)) {}

            'craete a try protection block
            Dim returnResultString As String
            Try
                'Declare what tha scrambleContent is
                Using scrambledContent As MemoryStream = New MemoryStream(scrambledContentBytes)
                    'Declared what the rijndael is and the CryptoSream array
                    Using cs As CryptoStream = New CryptoStream(scrambledContent, rijndael.CreateDecryptor(keyBytes, m_IVBytes), CryptoStreamMode.Read)
                        cs.Read(contentBytes, 0, contentBytes.Length)
                    End Using
                End Using
                returnResultString = System.Text.Encoding.UTF8.GetString(contentBytes)
                returnResultString = returnResultString.Replace(vbNullChar, String.Empty)

            Catch ex As System.Security.Cryptography.CryptographicException
                'Will hit this point if the encrption key does not decode the text 
                Throw New DecryptionException("Decryption Failed.", ex)
            End Try
            'Returns a clean string
            Return returnResultString

        End Function

        ''' <summary>
        ''' Decrypts a file and returns it as a string.
        ''' </summary>
        ''' <param name="FilePath">The path to the file where the encrypted content is stored.</param>
        ''' <param name="Key">The encryption key.</param>
        ''' <returns>The decrypted content.</returns>
        ''' <remarks>***NOTE*** NEVER USE THIS LIBRARY FOR ANYTHING EXTREMELY SENSITIVE AS IT IS NOT VERY SECURE.  USE FOR UI ITEMS WHERE YOU DO NOT WANT REGULAR PEOPLE TO BE ABLE TO CHECK OUT VALUES, I.E. PASSWORD IN A CONFIG FILE.</remarks>
        Public Shared Function DecryptContentFromFile(ByVal FilePath As String, ByVal Key As String) As String

            'Check Arguments
            If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("You must provide a file path to be decrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to decrypt the content.")


            'Call the other overload
            Dim Content As String = My.Computer.FileSystem.ReadAllText(FilePath)
            Return Decrypt(Content, Key)
        End Function

        ''' <summary>
        ''' Decrypts the content in a source file and wirtes it to a destination file.
        ''' </summary>
        ''' <remarks>***NOTE*** NEVER USE THIS LIBRARY FOR ANYTHING EXTREMELY SENSITIVE AS IT IS NOT VERY SECURE.  USE FOR UI ITEMS WHERE YOU DO NOT WANT REGULAR PEOPLE TO BE ABLE TO CHECK OUT VALUES, I.E. PASSWORD IN A CONFIG FILE.</remarks>
        Public Shared Sub DecryptFile(ByVal SourceFilePath As String, ByVal DestinationFilePath As String, ByVal Key As String)

            'Check Arguments
            If String.IsNullOrEmpty(SourceFilePath) Then Throw New ArgumentException("You must provide a source file path to be decrypted.")
            If String.IsNullOrEmpty(DestinationFilePath) Then Throw New ArgumentException("You must provide a destination file path to be decrypted.")
            If String.IsNullOrEmpty(Key) Then Throw New ArgumentException("You must provide a key to decrypt the content.")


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
