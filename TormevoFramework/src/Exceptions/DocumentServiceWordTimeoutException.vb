' Exception for a Word automation step in the document service that could not finish. Without
' arguments it uses a fixed default message; otherwise the caller's message and inner exception
' are passed on.
Namespace Exceptions
    <Serializable>
    Public Class DocumentServiceWordTimeoutException : Inherits Exception

        Sub New()
            MyBase.New("The document service could not complete a Microsoft Word Automation process.")
        End Sub

        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Sub New(ByVal Message As String, InnerException As System.Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
