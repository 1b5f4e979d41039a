Partial Public Class ManageCommunicationQueue

    Partial Public Class ParticipantCommunication

        ''' <summary>
        ''' The template of this communication's type for the way it is sent (a PreferredMethodOfContact
        ''' value: 1 print, 2 email, 5 text); Nothing when the type has none.
        ''' </summary>
        Public Function GetCommunicationTemplate(TemplateTypeID As Integer) As Model.CommunicationTemplate
            Return Model.DataServicesFactory.GetCommonDataService().GetCommunicationTemplate(CommunicationTypeID, TemplateTypeID)
        End Function

    End Class

End Class
