''' <summary>
''' Stand-in for the data-services server's hosting: one ServiceHost per service, each at the base
''' address followed by the service's name (VersioningService, LoginService, ...), over the binding
''' the clients use.
''' </summary>
Public Class DataServicesHost
    Implements IDisposable

    Private ReadOnly m_Hosts As New List(Of ServiceHost)

    Public Sub New(BaseAddress As Uri)
        ' Under Mono each endpoint keeps about four pool threads waiting for requests; without
        ' spare ones the first requests wait seconds for the pool to grow.
        Dim workers, completionPorts As Integer
        Threading.ThreadPool.GetMinThreads(workers, completionPorts)
        Threading.ThreadPool.SetMinThreads(Math.Max(workers, 64), completionPorts)
        Open(GetType(VersioningService), GetType(IVersioningDataService), BaseAddress)
        Open(GetType(DataSyncService), GetType(IDataSyncDataService), BaseAddress)
        Open(GetType(LoginService), GetType(ILoginDataService), BaseAddress)
        Open(GetType(SecurityService), GetType(ISecurityDataService), BaseAddress)
        Open(GetType(CommonService), GetType(ICommonDataService), BaseAddress)
        Open(GetType(CertificationService), GetType(ICertificationDataService), BaseAddress)
        Open(GetType(AppointmentService), GetType(IAppointmentDataService), BaseAddress)
        Open(GetType(FinanceService), GetType(IFinanceDataService), BaseAddress)
        Open(GetType(FamilyService), GetType(IFamilyDataService), BaseAddress)
        Open(GetType(VendorService), GetType(IVendorDataService), BaseAddress)
        Open(GetType(DocumentGenerationService), GetType(IDocumentGenerationDataService), BaseAddress)
        Open(GetType(FoodService), GetType(IFoodDataService), BaseAddress)
        Open(GetType(CarePlanService), GetType(ICarePlanDataService), BaseAddress)
        Open(GetType(InventoryService), GetType(IInventoryDataService), BaseAddress)
    End Sub

    Private Sub Open(Service As Type, Contract As Type, BaseAddress As Uri)
        Dim host As New ServiceHost(Service, New Uri(BaseAddress, Service.Name))
        Tormevo.ProxyService.ProxyServicesManager.KeepObjectReferences(host.AddServiceEndpoint(Contract, Tormevo.ProxyService.ProxyServicesManager.CreateBinding(), ""))
        For Each operation In host.Description.Endpoints.SelectMany(Function(e) e.Contract.Operations)
            operation.Behaviors.Add(New InstrumentStatuses)
        Next
        ' Mono's dispatcher answers even a FaultException with a generic fault unless told to pass details on.
        host.Description.Behaviors.Find(Of Description.ServiceDebugBehavior)().IncludeExceptionDetailInFaults = True
        host.Open()
        m_Hosts.Add(host)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each host As ServiceHost In m_Hosts
            host.Close()
        Next
    End Sub

End Class
