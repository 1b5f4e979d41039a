Namespace Tormevo.Model

    ''' <summary>
    ''' Communication queue record, as the view models read it.
    ''' </summary>
    Public Class CommunicationQueue
        Inherits ModelBase

        Public Property AppointmentID As Integer?
        Public Property AutoDialerCallOutcome As String
        Public Property ClinicID As Integer?
        Public Property CommunicationSent As Boolean
        Public Property CommunicationSentDate As Date
        Public Property CommunicationSentEmail As Boolean
        Public Property CommunicationSentMail As Boolean
        Public Property CommunicationSentPhone As Boolean
        Public Property CommunicationTypeID As Integer
        Public Property FamilyID As Integer?
        Public Property IndividualID As Integer?
        Public Property LastModifiedByAppUser As AppUser
        Public Property LocalAgencyID As Integer?
        ''' <summary>The record the communication is about (an appointment for appointment notices).</summary>
        Public Property ParentID As Integer?
        Public Property ReferredOrganizationID As Integer?
        Public Property StaffEventID As Integer?
        Public Property StateAgencyID As Integer?
        Public Property TemplateTypeID As Integer?
        Public Property TemplateEnumID As Integer
        Public Property ctCommunicationTemplateTypeID As Integer


        ''' <summary>Copies every value of this queue entry onto the other (a queue entry or a screen row built on one).</summary>
        Public Sub CopyValuesTo(Target As CommunicationQueue)
            For Each [property] In GetType(CommunicationQueue).GetProperties().Where(Function(_P) _P.CanRead AndAlso _P.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

        Public Shared Function AddOrUpdateToCommunicationQueue(Queue As CommunicationQueue) As Integer
            Return DataServicesFactory.GetCommonDataService().AddOrUpdateToCommunicationQueue(Queue)
        End Function

        ''' <summary>Saves the communication's outcome and the document that was sent.</summary>
        Public Shared Function AddOrUpdateToCommunicationQueueResults(Queue As CommunicationQueue, DocumentXaml As String) As Boolean
            Return DataServicesFactory.GetCommonDataService().AddOrUpdateToCommunicationQueueResults(Queue, DocumentXaml)
        End Function

        ''' <summary>
        ''' Queues a nutrition education class notice for each attendee (one per family member and
        ''' class); True once every notice is queued.
        ''' </summary>
        Public Shared Function AddOrUpdateNutritionEducationToCommunicationQueue(Attendees As List(Of NutritionEducationClassAttendee)) As Boolean
            Dim _Queued As Boolean = True
            For Each _Attendee In Attendees
                Dim _Queue As New CommunicationQueue With {.FamilyID = _Attendee.FamilyID, .IndividualID = _Attendee.IndividualID,
                    .ParentID = _Attendee.NutritionEducationClassID, .TemplateEnumID = CommTemplateEnum.NutritionEducationClassScheduled}
                _Queued = AddOrUpdateToCommunicationQueue(_Queue) > 0 AndAlso _Queued
            Next
            Return _Queued
        End Function

    End Class

End Namespace
