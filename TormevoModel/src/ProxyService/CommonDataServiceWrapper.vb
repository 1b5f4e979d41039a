Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the common data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CommonDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICommonDataService)
        Implements Model.ICommonDataService

        Public Sub New()
            MyBase.New("CommonService")
        End Sub

        Public Function GetAllCheckoutedClinicIDs() As String Implements Model.ICommonDataService.GetAllCheckoutedClinicIDs
            Return Service.GetAllCheckoutedClinicIDs()
        End Function

        Public Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean Implements Model.ICommonDataService.IsServerAvailable
            Return Service.IsServerAvailable(Server, Port, Timeout)
        End Function

        Public Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements Model.ICommonDataService.ReadAllTextUpload
            Return Service.ReadAllTextUpload(FileName, FileStream, ErrorDescription)
        End Function

        Public Function GetStateAgencies() As List(Of Model.StateAgency) Implements Model.ICommonDataService.GetStateAgencies
            Return Service.GetStateAgencies()
        End Function

        Public Function GetPhalconMessages(MessageControlID As String) As List(Of Model.PhalconMessage) Implements Model.ICommonDataService.GetPhalconMessages
            Return Service.GetPhalconMessages(MessageControlID)
        End Function

        ' b1
        Public Function GetSystemConfiguration() As Model.SystemConfiguration Implements Model.ICommonDataService.GetSystemConfiguration
            Return Service.GetSystemConfiguration()
        End Function

        Public Function SaveSystemConfiguration(Configuration As Model.SystemConfiguration) As Model.SystemConfiguration Implements Model.ICommonDataService.SaveSystemConfiguration
            Return Service.SaveSystemConfiguration(Configuration)
        End Function

        Public Function GetConfiguration() As Model.Configuration Implements Model.ICommonDataService.GetConfiguration
            Return Service.GetConfiguration()
        End Function

    End Class

End Namespace
