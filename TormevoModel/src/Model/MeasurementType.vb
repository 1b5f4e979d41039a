Namespace Tormevo.Model

    ''' <summary>The unit system a measurement was entered in.</summary>
    Public Enum MeasurementType
        Standard
        Metric
    End Enum

End Namespace
