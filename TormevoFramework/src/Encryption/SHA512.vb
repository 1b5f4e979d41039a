Imports System.Text
Imports System.Security.Cryptography

Namespace Encryption

    Public NotInheritable Class SHA512

#Region " Private Members "

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Prevents instantiation of the class.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region " Encryption "

        ''' <summary>
        ''' Hashes rather than encrypts: the content's UTF-8 bytes go through SHA-512, and the
        ''' 64-byte digest comes back as Base64. Equal inputs always give the same 88-character
        ''' string, and an empty or Nothing input throws.
        ''' </summary>
        Public Shared Function Encrypt(ByVal Content As String) As String
            Dim byteSource() As Byte
            Dim byteHash() As Byte

            Dim HASHER As New System.Security.Cryptography.SHA512Managed()

            'Check Arguments
            If String.IsNullOrEmpty(Content) Then Throw New ArgumentException("You must provide content to be encrypted.")


            ' UTF-8 is fixed here, so a given string hashes the same on every machine.
            byteSource = System.Text.Encoding.UTF8.GetBytes(Content)
            byteHash = HASHER.ComputeHash(byteSource)

            'Convert the hash to a base-64 string
            Return Convert.ToBase64String(byteHash)

        End Function

#End Region

    End Class
End Namespace
