Namespace Tormevo.Model

    ''' <summary>
    ''' The EBT host's settings the screens read: the reply codes it answers with.
    ''' </summary>
    Public NotInheritable Class EBTConfiguration

        Private Sub New()
        End Sub

        ''' <summary>The reply code of success.</summary>
        Public Const SuccessfulErrorCode As String = "0000"

        ''' <summary>The ID of the kept EBT error code of success ("0000"); Nothing when it is not kept.</summary>
        Public Shared Function GetSuccessfulErrorCodeId() As Integer?
            Dim _Success = If(Configuration.Current.EBTErrorCodes, New List(Of Lookup.EBTErrorCode)).FirstOrDefault(Function(_C) _C.Code = SuccessfulErrorCode)
            Return If(_Success Is Nothing, CType(Nothing, Integer?), _Success.ID)
        End Function

    End Class

End Namespace
