''' <summary>
''' Metric to US customary conversions of the measurements shown on charts.
''' </summary>
Public Module UnitConversions
    Public Function KilogramsToPounds(ByVal Kilograms As Double) As Double
        Return Kilograms * 2.20462262185
    End Function

    Public Function CentimetersToInches(ByVal Centimeters As Double) As Double
        Return Centimeters / 2.54
    End Function
End Module
