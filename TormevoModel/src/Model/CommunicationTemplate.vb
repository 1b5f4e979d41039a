Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplate
        Inherits ModelBase

        Public Property CommunicationTypeID As Integer
        ''' <summary>How the template is sent (PreferredMethodOfContact: print, email, text...).</summary>
        Public Property ctCommunicationTemplateTypeID As Integer
        Public Property Subject As String

    End Class

End Namespace
