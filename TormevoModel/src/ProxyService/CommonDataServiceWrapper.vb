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

        Public Function GetClinic(ClinicID As Integer) As Model.Clinic Implements Model.ICommonDataService.GetClinic
            Return Service.GetClinic(ClinicID)
        End Function

        Public Function GetClinics() As List(Of Model.Clinic) Implements Model.ICommonDataService.GetClinics
            Return Service.GetClinics()
        End Function

        Public Function GetLocalAgencies() As List(Of Model.LocalAgency) Implements Model.ICommonDataService.GetLocalAgencies
            Return Service.GetLocalAgencies()
        End Function

        Public Function GetActiveAppUsersByClinicID(ClinicID As Integer) As List(Of Model.AppUser) Implements Model.ICommonDataService.GetActiveAppUsersByClinicID
            Return Service.GetActiveAppUsersByClinicID(ClinicID)
        End Function

        Public Function SaveWICStaff(Staff As Model.WICStaff) As Model.WICStaff Implements Model.ICommonDataService.SaveWICStaff
            Return Service.SaveWICStaff(Staff)
        End Function

        Public Sub DeleteWICStaff(WICStaffID As Integer) Implements Model.ICommonDataService.DeleteWICStaff
            Service.DeleteWICStaff(WICStaffID)
        End Sub

        Public Function SendMail(Message As Tormevo.Framework.Network.SerializeableMailMessage) As Boolean Implements Model.ICommonDataService.SendMail
            Return Service.SendMail(Message)
        End Function

        Public Sub AutodialFamilies(StateAgencyID As Integer, FamilyIDs As List(Of Integer)) Implements Model.ICommonDataService.AutodialFamilies
            Service.AutodialFamilies(StateAgencyID, FamilyIDs)
        End Sub

        Public Function GetAutomatedProcessingTasks() As List(Of Model.AutomatedProcessingTask) Implements Model.ICommonDataService.GetAutomatedProcessingTasks
            Return Service.GetAutomatedProcessingTasks()
        End Function

        Public Function SaveAutomatedProcessingTask(Task As Model.AutomatedProcessingTask) As Integer Implements Model.ICommonDataService.SaveAutomatedProcessingTask
            Return Service.SaveAutomatedProcessingTask(Task)
        End Function

    End Class

End Namespace
