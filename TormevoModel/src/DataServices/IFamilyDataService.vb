Namespace Tormevo.Model

    ''' <summary>
    ''' Families, their members and participants.
    ''' </summary>
    <ServiceContract()>
    <ServiceKnownType(GetType(Woman))>
    Public Interface IFamilyDataService
        Inherits IFamilyDataSvc

        ''' <summary>The ID of the individual with that participant ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer?

        <OperationContract()>
        Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Family)

        <OperationContract()>
        Sub SaveCndsTxHistory(Record As CndsTransactionHistory)

        ' --- b8 ---
        <OperationContract()>
        Function SaveTelehealthCommMessage(Message As TelehealthCommMessage) As Integer

        <OperationContract()>
        Function GetTelehealthCommMessages(FamilyID As Integer) As List(Of TelehealthCommMessage)

        <OperationContract()>
        Function SaveTelehealthCommDocument(Document As TelehealthCommDocument) As Integer

        <OperationContract()>
        Function GetTelehealthCommDocuments(FamilyID As Integer) As List(Of TelehealthCommDocument)

        <OperationContract()>
        Function SaveTelehealthDocumentContent(Content As TelehealthDocumentContent) As Integer

        <OperationContract()>
        Function GetTelehealthDocumentContent(ID As Integer) As TelehealthDocumentContent

        <OperationContract()>
        Function SaveTelehealthMeetingLink(Link As TelehealthMeetingLink) As Integer

        ''' <summary>The appointment's video meeting links, oldest first.</summary>
        <OperationContract()>
        Function GetTelehealthMeetingLinks(AppointmentID As Integer) As List(Of TelehealthMeetingLink)

        ''' <summary>The portal data of that kind sent for the family (FamilyID > 0) or the member, oldest first.</summary>
        <OperationContract()>
        Function GetTelehealthPortalData(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthPortalData)

        ''' <summary>The portal documents of that kind sent for the family (FamilyID > 0) or the member.</summary>
        <OperationContract()>
        Function GetTelehealthDocumentResults(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthDocumentResult)

        <OperationContract()>
        Function GetTelehealthPortalDocument(TelehealthDocumentID As Integer) As Byte()

        ' --- end b8 ---
    End Interface

End Namespace
