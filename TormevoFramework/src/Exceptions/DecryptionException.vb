' Exception for failed decryption. The parameterless constructor supplies a fixed default message,
' and the other constructors pass on a caller's message and an optional inner exception.
Namespace Exceptions
    <Serializable>
    Public Class DecryptionException : Inherits System.Exception

        Sub New()
            MyBase.New("The provided string could not be successfully decrypted with the provided key.")
        End Sub

        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Sub New(ByVal Message As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
