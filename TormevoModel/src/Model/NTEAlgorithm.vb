Namespace Tormevo.Model
    ''' <summary>
    ''' NTEAlgorithm record, as the view models read it.
    ''' </summary>
    Public Class NTEAlgorithm
        Inherits ModelBase

        Public Property Name As String
        Public Shared Function GetAllNTEAlgorithms() As List(Of NTEAlgorithm)
            Return DataServicesFactory.GetAppointmentDataService().GetAllNTEAlgorithms()
        End Function
    End Class
End Namespace
