Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template content record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplateContent
        Inherits ModelBase

        Public Property CommunicationTemplateID As Integer
        Public Property Content As String
        Public Property lkLanguageReadID As Integer

    End Class

End Namespace
