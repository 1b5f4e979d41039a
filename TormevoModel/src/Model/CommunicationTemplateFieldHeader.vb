Namespace Tormevo.Model

    ''' <summary>
    ''' A heading the template fields are grouped under; its ID is the fields' ctNavModuleID.
    ''' </summary>
    Public Class CommunicationTemplateFieldHeader
        Inherits ModelBase

        Public Property Name As String

    End Class

End Namespace
