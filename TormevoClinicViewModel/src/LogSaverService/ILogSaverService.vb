Namespace LogSaverService
    ''' <summary>
    ''' Contract of the logging service that LogSaver sends logs to.
    ''' </summary>
    <System.ServiceModel.ServiceContract(Name:="LogSaver")>
    Public Interface ILogSaverService
        <System.ServiceModel.OperationContract()>
        Sub Save(ByVal Log As Tormevo.Logging.ILogBase)
    End Interface
End Namespace
