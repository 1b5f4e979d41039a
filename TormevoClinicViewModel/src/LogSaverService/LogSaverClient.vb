Namespace LogSaverService
    ''' <summary>
    ''' WCF client of the logging service. The address comes from the LogSaverServiceAddress
    ''' application setting, and defaults to the service on this machine.
    ''' </summary>
    Public Class LogSaverClient
        Inherits System.ServiceModel.ClientBase(Of ILogSaverService)
        Implements ILogSaverService

        Public Sub New()
            MyBase.New(New System.ServiceModel.BasicHttpBinding(),
                       New System.ServiceModel.EndpointAddress(If(System.Configuration.ConfigurationManager.AppSettings("LogSaverServiceAddress"),
                                                                  "http://localhost/Tormevo/LogSaverService.svc")))
        End Sub

        Public Sub Save(ByVal Log As Tormevo.Logging.ILogBase) Implements ILogSaverService.Save
            Channel.Save(Log)
        End Sub
    End Class
End Namespace
