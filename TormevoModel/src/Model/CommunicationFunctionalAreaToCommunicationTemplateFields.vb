Namespace Tormevo.Model

    ''' <summary>
    ''' Links a communication functional area to a template field that templates of that area may
    ''' insert.
    ''' </summary>
    Public Class CommunicationFunctionalAreaToCommunicationTemplateFields
        Inherits ModelBase

        Public Property CommunicationFunctionalAreaID As Integer
        Public Property CommunicationTemplateFieldsID As Integer

        ''' <summary>The template field links of the functional area.</summary>
        Public Shared Function GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID(FunctionalAreaID As Integer) As List(Of CommunicationFunctionalAreaToCommunicationTemplateFields)
            Return DataServicesFactory.GetCommonDataService().GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID(FunctionalAreaID)
        End Function

    End Class

End Namespace
