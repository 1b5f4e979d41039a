''' <summary>
''' Stand-in for the family service: participants' individual IDs, families and CNDS transaction
''' history kept in the store; DataEncode answers the value Base64-encoded (UTF-8).
''' </summary>
Public Class FamilyService
    Implements IFamilyDataService

    Public Function DataEncode(Value As String) As String Implements IFamilyDataSvc.DataEncode
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Value))
    End Function

    Public Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer? Implements IFamilyDataService.GetIndividualIDByParticipantID
        Dim id As Integer
        If IndividualIDs.TryGetValue(ParticipantID, id) Then Return id
        Return Nothing
    End Function

    Public Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Family) Implements IFamilyDataService.GetMultipleFamilies
        Return Table(Of Family).Where(Function(f) FamilyIDs.Contains(f.ID))
    End Function

    Public Sub SaveCndsTxHistory(Record As CndsTransactionHistory) Implements IFamilyDataService.SaveCndsTxHistory
        Table(Of CndsTransactionHistory).Save(Record)
    End Sub

    ' --- b8 ---
    Public Function SaveTelehealthCommMessage(Message As TelehealthCommMessage) As Integer Implements IFamilyDataService.SaveTelehealthCommMessage
        Return Table(Of TelehealthCommMessage).Save(Message)
    End Function

    Public Function GetTelehealthCommMessages(FamilyID As Integer) As List(Of TelehealthCommMessage) Implements IFamilyDataService.GetTelehealthCommMessages
        Return Table(Of TelehealthCommMessage).Where(Function(m) m.FamilyID = FamilyID)
    End Function

    Public Function SaveTelehealthCommDocument(Document As TelehealthCommDocument) As Integer Implements IFamilyDataService.SaveTelehealthCommDocument
        Return Table(Of TelehealthCommDocument).Save(Document)
    End Function

    Public Function GetTelehealthCommDocuments(FamilyID As Integer) As List(Of TelehealthCommDocument) Implements IFamilyDataService.GetTelehealthCommDocuments
        Return Table(Of TelehealthCommDocument).Where(Function(d) d.FamilyID = FamilyID)
    End Function

    Public Function SaveTelehealthDocumentContent(Content As TelehealthDocumentContent) As Integer Implements IFamilyDataService.SaveTelehealthDocumentContent
        Return Table(Of TelehealthDocumentContent).Save(Content)
    End Function

    Public Function GetTelehealthDocumentContent(ID As Integer) As TelehealthDocumentContent Implements IFamilyDataService.GetTelehealthDocumentContent
        Return Table(Of TelehealthDocumentContent).Find(ID)
    End Function

    Public Function SaveTelehealthMeetingLink(Link As TelehealthMeetingLink) As Integer Implements IFamilyDataService.SaveTelehealthMeetingLink
        Return Table(Of TelehealthMeetingLink).Save(Link)
    End Function

    Public Function GetTelehealthMeetingLinks(AppointmentID As Integer) As List(Of TelehealthMeetingLink) Implements IFamilyDataService.GetTelehealthMeetingLinks
        Return Table(Of TelehealthMeetingLink).Where(Function(l) l.AppointmentID = AppointmentID)
    End Function

    Public Function GetTelehealthPortalData(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthPortalData) Implements IFamilyDataService.GetTelehealthPortalData
        Return Table(Of TelehealthPortalData).Where(Function(d) d.TelehealthDataTypeID = TelehealthDataTypeID AndAlso If(FamilyID > 0, d.FamilyID.GetValueOrDefault() = FamilyID, d.IndividualID.GetValueOrDefault() = IndividualID))
    End Function

    Public Function GetTelehealthDocumentResults(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthDocumentResult) Implements IFamilyDataService.GetTelehealthDocumentResults
        Return Table(Of TelehealthDocumentResult).Where(Function(d) d.TelehealthDataTypeID = TelehealthDataTypeID AndAlso If(FamilyID > 0, d.FamilyID.GetValueOrDefault() = FamilyID, d.IndividualID.GetValueOrDefault() = IndividualID))
    End Function

    Public Function GetTelehealthPortalDocument(TelehealthDocumentID As Integer) As Byte() Implements IFamilyDataService.GetTelehealthPortalDocument
        Dim doc = Table(Of TelehealthDocumentResult).Where(Function(d) d.TelehealthDocumentID = TelehealthDocumentID).FirstOrDefault()
        Return If(doc Is Nothing, Nothing, doc.Content)
    End Function

    ' --- end b8 ---
End Class
