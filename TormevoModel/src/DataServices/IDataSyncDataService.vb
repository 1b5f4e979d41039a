Namespace Tormevo.Model

    ''' <summary>
    ''' Checking clinics out to an offline server and back in.
    ''' </summary>
    <ServiceContract()>
    Public Interface IDataSyncDataService

        ''' <summary>Returns when the state server answers; throws EndpointNotFoundException when it can't be reached.</summary>
        <OperationContract()>
        Sub CanConnect()

        ''' <summary>Who checked the clinic out and when; Nothing when it is not checked out.</summary>
        <OperationContract()>
        Function GetCheckOutInfo(ClinicID As Integer) As Tormevo.Framework.DataSyncCheckOutInfo


        ' Forced check-in
        ''' <summary>The clinic check-outs not yet checked in.</summary>
        <OperationContract()>
        Function GetCheckouts() As List(Of Checkout)

        <OperationContract()>
        Sub SaveCheckouts(Checkouts As List(Of Checkout))

        ''' <summary>The check-outs of that machine that were checked in by force (by a user, while the machine still held them).</summary>
        <OperationContract()>
        Function GetForcedCheckIns(MachineName As String) As List(Of Checkout)

    End Interface

End Namespace
