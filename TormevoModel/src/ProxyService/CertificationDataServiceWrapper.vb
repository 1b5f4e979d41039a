Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the certification data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CertificationDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICertificationDataService)
        Implements Model.ICertificationDataService

        Public Sub New()
            MyBase.New("CertificationService")
        End Sub

        Public Function ProcessParticipantAndProgramCharacteristicsStudyFile() As Boolean Implements Model.ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFile
            Return Service.ProcessParticipantAndProgramCharacteristicsStudyFile()
        End Function

        Public Function ProcessParticipantAndProgramCharacteristicsStudyFTP() As Boolean Implements Model.ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFTP
            Return Service.ProcessParticipantAndProgramCharacteristicsStudyFTP()
        End Function

        Public Function GetRiskCodes() As List(Of Model.RiskCode) Implements Model.ICertificationDataService.GetRiskCodes
            Return Service.GetRiskCodes()
        End Function

        Public Function GetRiskFactors() As List(Of Model.RiskFactor) Implements Model.ICertificationDataService.GetRiskFactors
            Return Service.GetRiskFactors()
        End Function

        Public Function GetSignaturebyId(ID As Integer) As Model.Signature Implements Model.ICertificationDataService.GetSignaturebyId
            Return Service.GetSignaturebyId(ID)
        End Function

        Public Function GetTemporaryCertificationsByClinicID(ClinicID As Integer, ByRef BloodworkDueDetails As List(Of Model.BloodworkDueDetail)) As List(Of Model.Certification) Implements Model.ICertificationDataService.GetTemporaryCertificationsByClinicID
            Return Service.GetTemporaryCertificationsByClinicID(ClinicID, BloodworkDueDetails)
        End Function

        Public Function UpdateDataItem(Request As Model.UpdateDataItemRequest) As Model.UpdateDataItemResponse Implements Model.ICertificationDataService.UpdateDataItem
            Return Service.UpdateDataItem(Request)
        End Function

        ' b6: food-benefit and M-O operations
        Public Function GetMedicalDocumentation(ActivityId As Integer) As Model.MedicalDocumentation Implements Model.ICertificationDataService.GetMedicalDocumentation
            Return Service.GetMedicalDocumentation(ActivityId)
        End Function

    End Class

End Namespace
