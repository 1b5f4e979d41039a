Namespace Tormevo.Model

    ''' <summary>
    ''' Where a measured WIC element value falls against its configured ranges: within, outside the
    ''' plausible range (a warning), or outside the possible one (an error).
    ''' </summary>
    Public Enum WICElementValidationResult
        OK
        Value_OK
        Value_OOR_OK
        AboveRange
        BelowRange
        IllegalAboveRange
        IllegalBelowRange
        Implausible
        Value_OOR_Implausible
        Impossible
        ImpossibleBelowMinValue
        ImpossibleBelowOrEqualMaxValue
        ImpossibleGreaterThanOrEqualMaxValue
        Value_GreaterThanAbsoluteMaximum
        Value_GreaterThanMaximum
        Value_LessThanAbsoluteMinimum
        Value_LessThanMinimum
    End Enum

End Namespace
