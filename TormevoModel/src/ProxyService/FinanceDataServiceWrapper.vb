Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the finance data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FinanceDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFinanceDataService)
        Implements Model.IFinanceDataService

        Public Sub New()
            MyBase.New("FinanceService")
        End Sub

        Public Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean Implements Model.IFinanceDataService.IsDuplicateCaseloadTrialAllocationName
            Return Service.IsDuplicateCaseloadTrialAllocationName(StateAgencyID, AllocationName, IsStateAgency, AgencyID)
        End Function

        Public Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte() Implements Model.IFinanceDataService.GetFNS798Report
            Return Service.GetFNS798Report(ParticipationMonthID, FileName)
        End Function

    End Class

End Namespace
