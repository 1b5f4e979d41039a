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

        ' --- b8 ---
        Public Function SaveTelehealthCommMessage(Message As Model.TelehealthCommMessage) As Integer Implements Model.IFamilyDataService.SaveTelehealthCommMessage
            Return Service.SaveTelehealthCommMessage(Message)
        End Function

        Public Function GetTelehealthCommMessages(FamilyID As Integer) As List(Of Model.TelehealthCommMessage) Implements Model.IFamilyDataService.GetTelehealthCommMessages
            Return Service.GetTelehealthCommMessages(FamilyID)
        End Function

        Public Function SaveTelehealthCommDocument(Document As Model.TelehealthCommDocument) As Integer Implements Model.IFamilyDataService.SaveTelehealthCommDocument
            Return Service.SaveTelehealthCommDocument(Document)
        End Function

        Public Function GetTelehealthCommDocuments(FamilyID As Integer) As List(Of Model.TelehealthCommDocument) Implements Model.IFamilyDataService.GetTelehealthCommDocuments
            Return Service.GetTelehealthCommDocuments(FamilyID)
        End Function

        Public Function SaveTelehealthDocumentContent(Content As Model.TelehealthDocumentContent) As Integer Implements Model.IFamilyDataService.SaveTelehealthDocumentContent
            Return Service.SaveTelehealthDocumentContent(Content)
        End Function

        Public Function GetTelehealthDocumentContent(ID As Integer) As Model.TelehealthDocumentContent Implements Model.IFamilyDataService.GetTelehealthDocumentContent
            Return Service.GetTelehealthDocumentContent(ID)
        End Function

        Public Function SaveTelehealthMeetingLink(Link As Model.TelehealthMeetingLink) As Integer Implements Model.IFamilyDataService.SaveTelehealthMeetingLink
            Return Service.SaveTelehealthMeetingLink(Link)
        End Function

        Public Function GetTelehealthMeetingLinks(AppointmentID As Integer) As List(Of Model.TelehealthMeetingLink) Implements Model.IFamilyDataService.GetTelehealthMeetingLinks
            Return Service.GetTelehealthMeetingLinks(AppointmentID)
        End Function

        Public Function GetTelehealthPortalData(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of Model.TelehealthPortalData) Implements Model.IFamilyDataService.GetTelehealthPortalData
            Return Service.GetTelehealthPortalData(FamilyID, IndividualID, TelehealthDataTypeID)
        End Function

        Public Function GetTelehealthDocumentResults(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of Model.TelehealthDocumentResult) Implements Model.IFamilyDataService.GetTelehealthDocumentResults
            Return Service.GetTelehealthDocumentResults(FamilyID, IndividualID, TelehealthDataTypeID)
        End Function

        Public Function GetTelehealthPortalDocument(TelehealthDocumentID As Integer) As Byte() Implements Model.IFamilyDataService.GetTelehealthPortalDocument
            Return Service.GetTelehealthPortalDocument(TelehealthDocumentID)
        End Function

        ' --- end b8 ---
    End Class

End Namespace
