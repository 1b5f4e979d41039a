Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplate
        Inherits ModelBase

    End Class

End Namespace
