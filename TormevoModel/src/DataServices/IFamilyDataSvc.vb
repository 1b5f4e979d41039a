Namespace Tormevo.Model

    ''' <summary>
    ''' The family service's encoding call; the shell calls it with "RefreshToken" to keep the
    ''' session alive after the time-out warning.
    ''' </summary>
    <ServiceContract()>
    Public Interface IFamilyDataSvc

        <OperationContract()>
        Function DataEncode(Value As String) As String

    End Interface

End Namespace
