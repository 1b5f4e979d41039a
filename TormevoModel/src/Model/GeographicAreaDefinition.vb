Namespace Tormevo.Model
    ''' <summary>
    ''' Geographic Area Definition record, as the view models read it.
    ''' </summary>
    Public Class GeographicAreaDefinition
        Public Property CountyID As Integer?
        Public Property ZipCodeID As Integer?
        Public Property GeographicAreaID As Integer
        ''' <summary>The zip code of ZipCodeID, for areas defined by zip code.</summary>
        Public Property ZipCode As String

        ''' <summary>The counties and zip codes of every geographic area.</summary>
        Public Shared Function GetAllGeographicAreaDefinition() As List(Of GeographicAreaDefinition)
            Return GeographicArea.GetAllGeographicArea().Where(Function(_A) _A.GeographicAreaDefinitions IsNot Nothing).SelectMany(Function(_A) _A.GeographicAreaDefinitions).ToList()
        End Function
    End Class
End Namespace
