Namespace Tormevo.Model

    ''' <summary>
    ''' Communication template fields record, as the view models read it.
    ''' </summary>
    Public Class CommunicationTemplateFields
        Inherits ModelBase

        Public Property Name As String
        Public Property ctNavModuleID As Integer

        ''' <summary>Every template field that communication templates may insert.</summary>
        Public Shared Function GetCommunicationTemplateFields() As List(Of CommunicationTemplateFields)
            Return DataServicesFactory.GetCommonDataService().GetCommunicationTemplateFields()
        End Function

    End Class

End Namespace
