Namespace Tormevo.Model
    ''' <summary>
    ''' Geographic Area Definition record, as the view models read it.
    ''' </summary>
    Public Class GeographicAreaDefinition
        Public Property CountyID As Integer
        Public Property ZipCodeID As Integer
        Public Property GeographicAreaID As Integer
    End Class
End Namespace
