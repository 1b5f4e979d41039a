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

    End Interface

End Namespace
