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

    End Class

End Namespace
