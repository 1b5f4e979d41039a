Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Portal Data record, as the view models read it.
    ''' </summary>
    Public Class TelehealthPortalData
        Inherits ModelBase

        ''' <summary>Whose data it is (the family, or one member) and which kind (a TelehealthDataType).</summary>
        Public Property FamilyID As Integer?
        ''' <summary>
        ''' Both IDs are nullable because a row belongs either to a family or to one member; the
        ''' lookups below pass 0 for whichever side they are not asking by.
        ''' </summary>
        Public Property IndividualID As Integer?
        Public Property TelehealthDataTypeID As Integer
        Public Property FamilyDemographic As TelehealthFamilyDemographic
        Public Property DiscussionFreeFormTopic As TelehealthDiscussionFreeFormTopic
        ''' <summary>
        ''' This list and the next two have no initializer and stay Nothing until set, whereas
        ''' NewFamilyMembers and the lists after it start empty, so enumerating the first three on a
        ''' fresh object throws.
        ''' </summary>
        Public Property ParticipantDemographics As List(Of TelehealthAssessmentQA)
        Public Property DietHealthList As List(Of TelehealthAssessmentQA)
        Public Property DiscussionCategoryTopicsList As List(Of String)
        Public Property NewFamilyMembers As List(Of TelehealthNewFamilyMember) = New List(Of TelehealthNewFamilyMember)
        Public Property FamilyAssessmentList As List(Of TelehealthAssessmentQA) = New List(Of TelehealthAssessmentQA)
        Public Property AnthroLabSourceText As String
        Public Property HealthInformationList As List(Of TelehealthAssessmentQA) = New List(Of TelehealthAssessmentQA)
        Public Property EcoSocialList As List(Of TelehealthAssessmentQA) = New List(Of TelehealthAssessmentQA)

        ''' <summary>
        ''' Asks the factory for the family data service on every call; nothing is cached on the
        ''' class.
        ''' </summary>
        Private Shared Function Service() As IFamilyDataService
            Return DataServicesFactory.GetFamilyDataservice()
        End Function

        ''' <summary>The family's latest portal data of that kind; Nothing when none was sent.</summary>
        Public Shared Function GetTelehealthPortalData(FamilyID As Integer, DataType As TelehealthDataType) As TelehealthPortalData
            ' Passing 0 as the individual ID asks by family; LastOrDefault keeps the last row in
            ' the order the service returns them, and gives Nothing for an empty list.
            Return Service().GetTelehealthPortalData(FamilyID, 0, DataType).LastOrDefault()
        End Function

        Public Shared Function GetTelehealthPortalDataForIndividual(IndividualID As Integer, DataType As TelehealthDataType) As TelehealthPortalData
            ' Mirror of the family lookup, with 0 as the family ID; again only the last returned
            ' row is kept.
            Return Service().GetTelehealthPortalData(0, IndividualID, DataType).LastOrDefault()
        End Function

        Public Shared Function IsTelehealthDataAvailableForFamily(FamilyID As Integer, DataType As TelehealthDataType) As Boolean
            ' Fetches the whole row just to test it for Nothing, so checking first and then
            ' reading the data costs two service calls.
            Return GetTelehealthPortalData(FamilyID, DataType) IsNot Nothing
        End Function

        Public Shared Function IsTelehealthDataAvailableForIndividual(IndividualID As Integer, DataType As TelehealthDataType) As Boolean
            Return GetTelehealthPortalDataForIndividual(IndividualID, DataType) IsNot Nothing
        End Function

        Public Shared Function GetTelehealthPortalDocumentResultsForFamily(FamilyID As Integer, DataType As TelehealthDataType) As List(Of TelehealthDocumentResult)
            ' Unlike the portal data lookups, this keeps every returned document, not only the
            ' last.
            Return Service().GetTelehealthDocumentResults(FamilyID, 0, DataType)
        End Function

        Public Shared Function GetTelehealthPortalDocumentResultsForIndividual(IndividualID As Integer, DataType As TelehealthDataType) As List(Of TelehealthDocumentResult)
            Return Service().GetTelehealthDocumentResults(0, IndividualID, DataType)
        End Function

        Public Shared Function IsTelehealthDocumentsAvailableForFamily(FamilyID As Integer, DataType As TelehealthDataType) As Boolean
            ' Loads the full list and counts it; a caller that goes on to show the documents can
            ' count the list it fetches instead.
            Return GetTelehealthPortalDocumentResultsForFamily(FamilyID, DataType).Count > 0
        End Function

        Public Shared Function IsTelehealthDocumentsAvailableForIndividual(IndividualID As Integer, DataType As TelehealthDataType) As Boolean
            Return GetTelehealthPortalDocumentResultsForIndividual(IndividualID, DataType).Count > 0
        End Function

        ''' <summary>The file the family sent through the portal; Nothing when there is none.</summary>
        Public Shared Function GetTelehealthPortalDocument(TelehealthDocumentID As Integer) As Byte()
            Return Service().GetTelehealthPortalDocument(TelehealthDocumentID)
        End Function

        Public Shared Function GetTelehealthFamilyCommMessages(FamilyID As Integer) As List(Of TelehealthCommMessage)
            Return Service().GetTelehealthCommMessages(FamilyID)
        End Function

        Public Shared Function GetTelehealthFamilyCommDocs(FamilyID As Integer) As List(Of TelehealthCommDocument)
            Return Service().GetTelehealthCommDocuments(FamilyID)
        End Function

        ''' <summary>Keeps a document's content; returns its ID.</summary>
        Public Shared Function InsertTelehealthDocumentContent(Content As TelehealthDocumentContent) As Integer
            ' Returns the service's ID unchanged, with no > 0 test, and this method does not write
            ' it onto Content.
            Return Service().SaveTelehealthDocumentContent(Content)
        End Function

        Public Shared Function GetTelehealthDocumentContent(ID As Integer) As TelehealthDocumentContent
            Return Service().GetTelehealthDocumentContent(ID)
        End Function

        ''' <summary>Keeps the appointment's video meeting link; True when it was kept.</summary>
        Public Shared Function InsertTelehealthGoogleMeetLink(Link As TelehealthMeetingLink) As Boolean
            ' Any ID above zero counts as kept; unlike TelehealthCommMessage.Save, this method
            ' does not write the returned ID back onto Link.
            Return Service().SaveTelehealthMeetingLink(Link) > 0
        End Function

        ''' <summary>The appointment's latest video meeting link; Nothing when it has none.</summary>
        Public Shared Function GetTelehealthGoogleMeetLink(AppointmentID As Integer) As String
            ' An appointment may have several stored links, and the last one returned wins: for
            ' links [A, B] the result is B's MeetingLink, and an empty list gives Nothing.
            Dim link = Service().GetTelehealthMeetingLinks(AppointmentID).LastOrDefault()
            Return If(link Is Nothing, Nothing, link.MeetingLink)
        End Function
    End Class
End Namespace
