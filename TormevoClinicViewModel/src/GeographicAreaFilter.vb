' Holds optional city, state and county ID values for filtering.
Imports Tormevo.Common
Public Class GeographicAreaFilter
    Public City As String = Nothing
    Public State As String = Nothing
    Public CountyID As Integer? = Nothing
End Class
