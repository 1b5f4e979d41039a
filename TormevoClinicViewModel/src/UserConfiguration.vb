''' <summary>
''' Holds a global, mutable measurement standard flag, on by default.
''' </summary>
Module UserConfiguration
    Public IsMeasurementStandard As Boolean = True
End Module
