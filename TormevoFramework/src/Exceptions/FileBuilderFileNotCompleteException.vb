' Exception for CSV file content with the wrong number of values. The parameterless constructor
' uses a built-in message, and the overloads forward a custom message and an inner exception to
' the base.
Namespace Exceptions
    <Serializable>
    Public Class FileBuilderFileNotCompleteException : Inherits System.Exception

        Sub New()
            MyBase.New("An invalid number of values was provided to the CSV file.")
        End Sub

        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Sub New(ByVal Message As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
