Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template fields record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplateFields
        Inherits ModelBase

    End Class

End Namespace
