Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplate
        Inherits ModelBase

        ''' <summary>The clinic a clinic-level template belongs to; Nothing at the state and local agency levels.</summary>
        Public Property ClinicID As Integer?
        Public Property CommunicationTypeID As Integer
        ''' <summary>The local agency a local-agency-level template belongs to.</summary>
        Public Property LocalAgencyID As Integer?
        ''' <summary>The notice the template is for (CommTemplateEnum).</summary>
        Public Property TemplateEnumID As Integer
        ''' <summary>How the template is sent (PreferredMethodOfContact: print, email, text...).</summary>
        Public Property ctCommunicationTemplateTypeID As Integer
        Public Property Subject As String


        Private Shared ReadOnly Property Service As ICommonDataService
            Get
                Return DataServicesFactory.GetCommonDataservice()
            End Get
        End Property

        Public Shared Function GetCommunicationTemplateByID(ID As Integer) As CommunicationTemplate
            Return Service.GetCommunicationTemplateByID(ID)
        End Function

        ''' <summary>The templates of the communication type for that notice, at every level.</summary>
        Public Shared Function GetCommunicationTemplatesByTemplateEnumID(TemplateEnumID As Integer, CommunicationTypeID As Integer) As List(Of CommunicationTemplate)
            Return Service.GetCommunicationTemplatesByTemplateEnumID(TemplateEnumID, CommunicationTypeID)
        End Function

        Public Shared Function GetCommunicationTemplateContentList(CommunicationTemplateID As Integer) As List(Of CommunicationTemplateContent)
            Return Service.GetCommunicationTemplateContents(CommunicationTemplateID)
        End Function

        ''' <summary>The template's text in that language; Nothing when it has none.</summary>
        Public Shared Function GetCommunicationTemplateContentByLanguageID(LanguageID As Integer, CommunicationTemplateID As Integer) As CommunicationTemplateContent
            Return GetCommunicationTemplateContentList(CommunicationTemplateID).FirstOrDefault(Function(_C) _C.lkLanguageReadID = LanguageID)
        End Function

        ''' <summary>Saves the template and its text in one language; returns the template's ID.</summary>
        Public Shared Function AddOrUpdateCommunicationTemplate(Template As CommunicationTemplate, Content As CommunicationTemplateContent) As Integer
            Template.ID = Service.AddOrUpdateCommunicationTemplate(Template, Content)
            Return Template.ID
        End Function
        ''' <summary>Every heading the template fields are grouped under.</summary>
        Public Shared Function GetCommunicationTemplateFieldHeaders() As List(Of CommunicationTemplateFieldHeader)
            Return DataServicesFactory.GetCommonDataService().GetCommunicationTemplateFieldHeaders()
        End Function

    End Class

End Namespace
