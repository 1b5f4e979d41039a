Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template content record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplateContent
        Inherits ModelBase

    End Class

End Namespace
