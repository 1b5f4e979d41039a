Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher

Namespace WCF
    Public Class ExceptionMarshallingErrorHandler
        Implements IErrorHandler

        ''' <summary>
        ''' Returning True for ordinary exceptions tells WCF the error was handled, so the session
        ''' and instance context are not aborted. A FaultException returns False and follows WCF's
        ''' default handling.
        ''' </summary>
        Public Function HandleError(ByVal [error] As Exception) As Boolean _
            Implements IErrorHandler.HandleError

            If TypeOf [error] Is FaultException Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub ProvideFault(ByVal [error] As Exception, _
            ByVal version As MessageVersion, _
            ByRef fault As Message) _
            Implements IErrorHandler.ProvideFault

            ' Only exceptions that are not faults are converted, and a FaultException keeps the
            ' fault WCF already built.
            If Not TypeOf [error] Is FaultException Then
                ' The fault code is Sender and the reason is the exception message. The detail is
                ' the exception itself serialized with NetDataContractSerializer, which records
                ' CLR type names so a client holding the same assemblies can rebuild the original
                ' exception type.
                Dim msgFault As MessageFault = MessageFault.CreateFault( _
                    New FaultCode("Sender"), _
                    New FaultReason([error].Message), _
                    [error], _
                    New NetDataContractSerializer)
                ' Replaces the outgoing fault message in place through the ByRef parameter, with
                ' no action set.
                fault = Message.CreateMessage(version, msgFault, Nothing)
            End If
        End Sub
    End Class
End Namespace
