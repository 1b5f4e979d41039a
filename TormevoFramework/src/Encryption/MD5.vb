Imports System.Text
Imports System.Security.Cryptography


Namespace Encryption

    Public NotInheritable Class MD5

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

        Public Shared Function Encrypt(ByVal Content As String) As String
            Dim byteHash() As Byte

            ' Encoding used to turn the content into bytes for the MD5 hash.
            Dim UTF As New UTF8Encoding

            'Check Arguments
            If String.IsNullOrEmpty(Content) Then Throw New ArgumentException("You must provide content to be encrypted.")

            ' Hash the content once
            Using HASHER As New System.Security.Cryptography.MD5CryptoServiceProvider()
                byteHash = HASHER.ComputeHash(UTF.GetBytes(Content))
            End Using

            'ComputeHash is a method that returns a byte array.
            'To change the byte array into a string, use the following:
            Return System.Text.Encoding.UTF8.GetString(byteHash)

        End Function

#End Region

    End Class
End Namespace
