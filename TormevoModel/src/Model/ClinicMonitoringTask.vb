Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring task record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoringTask
        Inherits ModelBase

        Public Property Description As String
        Public Property IsActive As Boolean
        Public Property Name As Object

    End Class

End Namespace
