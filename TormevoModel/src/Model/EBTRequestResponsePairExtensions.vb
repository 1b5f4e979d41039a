Namespace Tormevo.Model

    ''' <summary>
    ''' Reading the outcome of requests sent to the EBT system.
    ''' </summary>
    Public Module EBTRequestResponsePairExtensions

        ''' <summary>
        ''' True when the EBT system answered with a rejection: sending the request again will not
        ''' help. A request with no answer is a communication failure, resent from the failure log.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsUnrecoverableFailure(Of T)(Pair As EBTRequestResponsePair(Of T)) As Boolean
            Return Pair.Response IsNot Nothing AndAlso Not Pair.Response.IsSuccess
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetRequests(Of T)(Pairs As IEnumerable(Of EBTRequestResponsePair(Of T))) As List(Of T)
            Return Pairs.Select(Function(p) p.Request).ToList()
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetResponses(Of T)(Pairs As IEnumerable(Of EBTRequestResponsePair(Of T))) As List(Of EBTResponseMessage)
            Return Pairs.Select(Function(p) p.Response).ToList()
        End Function

        ''' <summary>The requests of a list of pairs whose request type the caller names.</summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetRequests(Of T)(Pairs As IList) As List(Of T)
            Return Pairs.Cast(Of EBTRequestResponsePair(Of T))().GetRequests()
        End Function

        ''' <summary>The responses of a list of pairs whose request type the caller names.</summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetResponses(Of T)(Pairs As IList) As List(Of EBTResponseMessage)
            Return Pairs.Cast(Of EBTRequestResponsePair(Of T))().GetResponses()
        End Function

    End Module

End Namespace
