Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Growth Chart Type lookup value, as the view models read it.
    ''' </summary>
    Public Class GrowthChartType
        Inherits LookupBase

        Public Property ChartTypeCode As String
        Public Property Target As String
        Public Property TargetCode As String
        ''' <summary>
        ''' Every axis setting, bounds and interval included, is held as text; a chart must convert
        ''' YMin, YMax and YInterval to numbers before scaling the vertical axis.
        ''' </summary>
        Public Property YTitle As String
        Public Property YMeasurement As String
        Public Property YMin As String
        Public Property YMax As String
        Public Property YInterval As String
        ''' <summary>
        ''' The X settings mirror the Y ones for the horizontal axis.
        ''' </summary>
        Public Property XTitle As String
        Public Property XMeasurement As String
        Public Property XMin As String
        Public Property XMax As String
        Public Property XInterval As String
    End Class
End Namespace
