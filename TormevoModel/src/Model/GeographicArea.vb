Namespace Tormevo.Model
    ''' <summary>
    ''' Geographic Area record, as the view models read it.
    ''' </summary>
    Public Class GeographicArea
        Inherits ModelBase

        Public Property GeographicAreaDefinitions As List(Of GeographicAreaDefinition)
        Public Property IsActive As Boolean
        Public Property Name As String
        Public Property Abbreviation As String
        Public Property GeographicAreaUnitID As Integer
        Public Property IsCorporate As Boolean
    End Class
End Namespace
