Namespace Tormevo.Model

    ''' <summary>
    ''' Outcome of checking a WIC element's value against its configured ranges: the range results
    ''' (OK ... Impossible), the age-range results (Impossible...Value) and the weight/height value
    ''' results (Value_...).
    ''' </summary>
    Public Enum WICElementValidationResult
        OK
        BelowRange
        AboveRange
        Implausible
        IllegalBelowRange
        IllegalAboveRange
        Impossible
        ImpossibleBelowMinValue
        ImpossibleBelowOrEqualMaxValue
        ImpossibleGreaterThanOrEqualMaxValue
        Value_OK
        Value_OOR_OK
        Value_OOR_Implausible
        Value_LessThanMinimum
        Value_GreaterThanMaximum
        Value_LessThanAbsoluteMinimum
        Value_GreaterThanAbsoluteMaximum
    End Enum

End Namespace
