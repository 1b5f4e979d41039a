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

        ' b4: stored files of scanned documents and signatures
        Public Function SaveStoredFile(FileName As String, Content As Byte()) As Boolean Implements Model.ICommonDataService.SaveStoredFile
            Return Service.SaveStoredFile(FileName, Content)
        End Function

        Public Function GetStoredFile(FileName As String) As Byte() Implements Model.ICommonDataService.GetStoredFile
            Return Service.GetStoredFile(FileName)
        End Function

        Public Function SaveStaffEventScannedDocuments(StaffEventID As Integer, Documents As List(Of Model.ScannedDocument)) As Boolean Implements Model.ICommonDataService.SaveStaffEventScannedDocuments
            Return Service.SaveStaffEventScannedDocuments(StaffEventID, Documents)
        End Function

    End Class

End Namespace
