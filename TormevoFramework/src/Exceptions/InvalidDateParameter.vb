' Exception type with three constructors. The parameterless one uses the fixed message below, and
' the other two hand the caller's message and inner exception straight to the base class.
Namespace Exceptions
    <Serializable>
    Public Class InvalidDateParameter : Inherits System.Exception

        Sub New()
            MyBase.New("An invalid or improperly rounded dimension (lenght or weight) value was provided.")
        End Sub

        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Sub New(ByVal Message As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
