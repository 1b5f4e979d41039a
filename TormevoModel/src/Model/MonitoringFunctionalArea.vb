Namespace Tormevo.Model
    ''' <summary>
    ''' Monitoring Functional Area record, as the view models read it.
    ''' </summary>
    Public Class MonitoringFunctionalArea
        Inherits ModelBase

        Public Property Name As String
        Public Property Description As String
        Public Property IsActive As Boolean?
    End Class
End Namespace
