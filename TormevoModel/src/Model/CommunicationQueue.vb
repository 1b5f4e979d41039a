Namespace Tormevo.Model

    ''' <summary>
    ''' Communication queue record, as the view models read it.
    ''' </summary>
    Public Class CommunicationQueue
        Inherits ModelBase

        Public Property AutoDialerCallOutcome As String
        Public Property ClinicID As Integer
        Public Property CommunicationSent As Boolean
        Public Property CommunicationSentDate As Date
        Public Property CommunicationSentEmail As Boolean
        Public Property CommunicationSentMail As Boolean
        Public Property CommunicationSentPhone As Boolean
        Public Property CommunicationTypeID As Integer
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer
        Public Property LastModifiedByAppUser As AppUser
        Public Property LocalAgencyID As Integer
        Public Property StateAgencyID As Integer
        Public Property TemplateEnumID As Integer
        Public Property ctCommunicationTemplateTypeID As Integer

    End Class

End Namespace
