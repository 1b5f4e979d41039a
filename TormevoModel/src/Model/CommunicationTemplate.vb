Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplate
        Inherits ModelBase

        Public Property CommunicationTypeID As Integer
        Public Property Subject As String

    End Class

End Namespace
