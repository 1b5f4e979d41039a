Namespace Tormevo.Model

    ''' <summary>
    ''' Communication functional area record, as the view models read it.
    ''' </summary>
    Public Class CommunicationFunctionalArea
        Inherits ModelBase

        Public Property Name As String

        Public Shared Function GetAllCommunicationFunctionalAreas() As List(Of CommunicationFunctionalArea)
            Return DataServicesFactory.GetCommonDataService().GetAllCommunicationFunctionalAreas()
        End Function

        ''' <summary>The functional area of that ID; Nothing when there is none.</summary>
        Public Shared Function GetAllCommunicationFunctionalAreasByFunctionalAreaID(FunctionalAreaID As Integer) As CommunicationFunctionalArea
            Return GetAllCommunicationFunctionalAreas().FirstOrDefault(Function(a) a.ID = FunctionalAreaID)
        End Function

    End Class

End Namespace
