' Exception for an invalid BMI value. The parameterless constructor sets a default message, and
' the other constructors forward a given message and inner exception to the base.
Namespace Exceptions
    <Serializable>
    Public Class InvalidBMIException : Inherits System.Exception

        Sub New()
            MyBase.New("An invalid or BMI value was provided.")
        End Sub

        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Sub New(ByVal Message As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
