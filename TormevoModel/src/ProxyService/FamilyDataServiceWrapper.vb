Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the family data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FamilyDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFamilyDataService)
        Implements Model.IFamilyDataService

        Public Sub New()
            MyBase.New("FamilyService")
        End Sub

        Public Function DataEncode(Value As String) As String Implements Model.IFamilyDataSvc.DataEncode
            Return Service.DataEncode(Value)
        End Function

        Public Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer? Implements Model.IFamilyDataService.GetIndividualIDByParticipantID
            Return Service.GetIndividualIDByParticipantID(ParticipantID)
        End Function

        Public Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Model.Family) Implements Model.IFamilyDataService.GetMultipleFamilies
            Return Service.GetMultipleFamilies(FamilyIDs)
        End Function

        Public Sub SaveCndsTxHistory(Record As Model.CndsTransactionHistory) Implements Model.IFamilyDataService.SaveCndsTxHistory
            Service.SaveCndsTxHistory(Record)
        End Sub

        ' b1
        Public Function GetSanctionedIndividuals(CaseSanctionID As Integer) As List(Of Model.SanctionedIndividual) Implements Model.IFamilyDataService.GetSanctionedIndividuals
            Return Service.GetSanctionedIndividuals(CaseSanctionID)
        End Function

        Public Sub SaveSanctionedIndividuals(IndividualIDs As List(Of Integer), CaseSanctionID As Integer) Implements Model.IFamilyDataService.SaveSanctionedIndividuals
            Service.SaveSanctionedIndividuals(IndividualIDs, CaseSanctionID)
        End Sub

        Public Function GetAlertsForFamily(FamilyID As Integer) As List(Of Model.AlertFamily) Implements Model.IFamilyDataService.GetAlertsForFamily
            Return Service.GetAlertsForFamily(FamilyID)
        End Function

        Public Function SaveAlertFamily(Alert As Model.AlertFamily) As Integer Implements Model.IFamilyDataService.SaveAlertFamily
            Return Service.SaveAlertFamily(Alert)
        End Function

    End Class

End Namespace
