Namespace Tormevo.Model

    ''' <summary>
    ''' EBT response message: result passed between the view models and the data services.
    ''' </summary>
    Public Class EBTResponseMessage

        Public Property ErrorCode As String
        Public Property IsSuccess As Boolean

        ''' <summary>The EBT host answered the request with a failure (no response at all is not a failure).</summary>
        Public Shared Function IsFailure(Message As EBTResponseMessage) As Boolean
            Return Message IsNot Nothing AndAlso Not Message.IsSuccess
        End Function

        ''' <summary>A failure that carries no EBT error code: the call itself broke instead of being answered.</summary>
        Public Shared Function IsException(Message As EBTResponseMessage) As Boolean
            Return IsFailure(Message) AndAlso String.IsNullOrEmpty(Message.ErrorCode)
        End Function

        ''' <summary>The request's public values, one "Name: value" line each; empty for no request.</summary>
        Public Function GetRequestString(Request As Object) As String
            If Request Is Nothing Then Return String.Empty
            Dim text As New Text.StringBuilder
            For Each prop In Request.GetType().GetProperties().Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0)
                text.AppendLine(prop.Name & ": " & Convert.ToString(prop.GetValue(Request, Nothing)))
            Next
            Return text.ToString()
        End Function

        ''' <summary>This response and its request as text, for copying to the clipboard.</summary>
        Public Function GetDebugString(Request As Object) As String
            Return "IsSuccess: " & IsSuccess & Environment.NewLine &
                "ErrorCode: " & ErrorCode & Environment.NewLine &
                If(Request Is Nothing, String.Empty, Request.GetType().Name & Environment.NewLine & GetRequestString(Request))
        End Function
    End Class

End Namespace
