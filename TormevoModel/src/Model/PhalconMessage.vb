Namespace Tormevo.Model

    ''' <summary>
    ''' A message sent along with a Phalcon request, looked up by the request's message control ID.
    ''' </summary>
    Public Class PhalconMessage
        Inherits ModelBase

        Public Property MessageControlID As String
        Public Property Source As String
        Public Property Text As String

    End Class

End Namespace
