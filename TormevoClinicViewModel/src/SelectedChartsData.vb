''' <summary>
''' One data point of a chart series: the value on the dependent (vertical) axis, the value or
''' category on the independent axis, and the tool tips shown for the point.
''' </summary>
Public Class SelectedChartsData

    Public Property DependantValue As Double
    Public Property IndependantValue As Object
    Public Property ToolTip As String
    Public Property DataPointToolTip As String
End Class
