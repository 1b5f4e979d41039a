Namespace Tormevo.Model

    ''' <summary>
    ''' One request sent to the EBT processor with the response it got back; the issuance screens
    ''' show the failed ones.
    ''' </summary>
    Public Class EBTRequestResponsePair(Of T)

        Public Property Request As T
        Public Property Response As EBTResponseMessage

    End Class

End Namespace
