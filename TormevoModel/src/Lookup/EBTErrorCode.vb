Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' EBT error code lookup item.
    ''' </summary>
    Public Class EBTErrorCode
        Inherits LookupBase

        ''' <summary>The code the EBT host replies with ("0000" is success).</summary>
        Public Property Code As String

        ''' <summary>The name kept for that reply code; Nothing when the code is not kept.</summary>
        Public Shared Function GetErrorCodeName(Code As String) As String
            Return Configuration.Current.EBTErrorCodes?.FirstOrDefault(Function(c) c.Code = Code)?.Name
        End Function

    End Class

End Namespace
