Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template fields record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplateFields
        Inherits ModelBase

        Public Property Name As String
        Public Property ctNavModuleID As Integer

    End Class

End Namespace
