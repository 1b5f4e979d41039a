' Exception for a badly formed XML format definition document. It has a default message, plus
' overloads that forward a custom message and an optional inner exception to the base.
Namespace Exceptions
    <Serializable>
    Public Class InvalidFormatDefinitionException : Inherits System.Exception

        Sub New()
            MyBase.New("The Xml Format Definition document is not formatted correctly.")
        End Sub

        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Sub New(ByVal Message As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
