Imports System.Runtime.Serialization
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher

Namespace WCF
    ''' <summary>
    ''' Client side of ExceptionMarshallingErrorHandler: a fault whose detail the service wrote
    ''' with NetDataContractSerializer is read back and its exception rethrown to the caller.
    ''' </summary>
    Public Class ExceptionMarshallingMessageInspector
        Implements IClientMessageInspector

        Public Function BeforeSendRequest(ByRef request As Message, ByVal channel As System.ServiceModel.IClientChannel) As Object _
            Implements IClientMessageInspector.BeforeSendRequest
            Return Nothing
        End Function

        Public Sub AfterReceiveReply(ByRef reply As Message, ByVal correlationState As Object) _
            Implements IClientMessageInspector.AfterReceiveReply

            If Not reply.IsFault Then Return

            ' A message can be read once, so the reply is buffered and a fresh copy handed on.
            Dim buffer As MessageBuffer = reply.CreateBufferedCopy(Integer.MaxValue)
            reply = buffer.CreateMessage()
            Dim fault As MessageFault = MessageFault.CreateFault(buffer.CreateMessage(), Integer.MaxValue)
            If Not fault.HasDetail Then Return

            Dim detail As Exception = Nothing
            Try
                detail = TryCast(fault.GetDetail(Of Object)(New NetDataContractSerializer), Exception)
            Catch ex As SerializationException
                ' Not written by ExceptionMarshallingErrorHandler: left to the usual fault handling.
            End Try
            If detail IsNot Nothing Then Throw detail
        End Sub
    End Class
End Namespace
