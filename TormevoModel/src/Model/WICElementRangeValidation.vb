Namespace Tormevo.Model

    ''' <summary>The measured or entered values that have a configured plausible range.</summary>
    Public Enum WICElement
        ''' <summary>
        ''' Members after this take the following numbers in declaration order (PARENT1HEIGHTCM is
        ''' 2, AnthroWeightKilograms 8, Para 11); Validate matches these numbers against the stored
        ''' WICElementID, so inserting or reordering members changes which configured range each
        ''' element gets.
        ''' </summary>
        PARENT1HEIGHT = 1
        PARENT1HEIGHTCM
        PARENT1WEIGHTOZ
        PARENT1WEIGHTKG
        AnthroHeightInches
        AnthroHeightCentimeters
        AnthroWeightOunces
        AnthroWeightKilograms
        ''' <summary>A woman's age, in months.</summary>
        WomanAgeRange
        ''' <summary>A woman's number of pregnancies.</summary>
        Gravida
        ''' <summary>A woman's number of births.</summary>
        Para
    End Enum

    ''' <summary>
    ''' The configured range of one element: values outside MinValue..MaxValue are questioned,
    ''' values outside AbsoluteMinValue..AbsoluteMaxValue can't be right. Validate answers a value's
    ''' place in it.
    ''' </summary>
    Public Class WICElementRangeValidation
        Inherits ModelBase

        Public Property WICElementID As Integer
        Public Property MinValue As Decimal
        Public Property MaxValue As Decimal
        Public Property AbsoluteMinValue As Decimal
        Public Property AbsoluteMaxValue As Decimal
        ''' <summary>Set by Validate: the value checked and where it falls.</summary>
        Public Property Value As Decimal
        Public Property Result As WICElementValidationResult

        ''' <summary>Checks the value against the element's configured range; an element with no range passes.</summary>
        Public Shared Function Validate(Element As WICElement, Value As Decimal) As WICElementRangeValidation
            ' Each call reads the full range list from the data service and keeps the first row
            ' whose WICElementID equals the element's number; any further rows for the same
            ' element are ignored.
            Dim range = DataServicesFactory.GetCommonDataservice().GetWICElementRanges().FirstOrDefault(Function(r) r.WICElementID = Element)
            ' With no configured row the limits are the extremes of Decimal, so Classify returns
            ' OK or Value_OK for nearly any value; the one exception is a woman's age of exactly
            ' Decimal.MaxValue, which the >= test still rejects.
            If range Is Nothing Then range = New WICElementRangeValidation With {.WICElementID = Element, .MinValue = Decimal.MinValue, .MaxValue = Decimal.MaxValue, .AbsoluteMinValue = Decimal.MinValue, .AbsoluteMaxValue = Decimal.MaxValue}
            range.Value = Value
            range.Result = range.Classify(Element, Value)
            Return range
        End Function

        ''' <summary>
        ''' Each case checks the absolute limits before the plausible ones, so a value outside both
        ''' gets the stronger result.
        ''' </summary>
        Private Function Classify(Element As WICElement, Value As Decimal) As WICElementValidationResult
            Select Case Element
                Case WICElement.WomanAgeRange
                    If Value < AbsoluteMinValue Then Return WICElementValidationResult.ImpossibleBelowMinValue
                    ' Unlike the other cases, the absolute maximum itself is out: with
                    ' AbsoluteMaxValue 600, an age of 600 is ImpossibleGreaterThanOrEqualMaxValue
                    ' while 599 goes on to the plausible check.
                    If Value >= AbsoluteMaxValue Then Return WICElementValidationResult.ImpossibleGreaterThanOrEqualMaxValue
                    If Value < MinValue OrElse Value > MaxValue Then Return WICElementValidationResult.Implausible
                    Return WICElementValidationResult.OK
                ' Low and high sides differ here: with MinValue 10, MaxValue 50, AbsoluteMinValue
                ' 5 and AbsoluteMaxValue 80, a value of 7 gives Value_OOR_OK, 60 gives
                ' Value_OOR_Implausible and 90 gives Value_GreaterThanAbsoluteMaximum.
                Case WICElement.AnthroHeightInches, WICElement.AnthroHeightCentimeters, WICElement.AnthroWeightOunces, WICElement.AnthroWeightKilograms
                    If Value < AbsoluteMinValue Then Return WICElementValidationResult.Value_LessThanAbsoluteMinimum
                    If Value > AbsoluteMaxValue Then Return WICElementValidationResult.Value_GreaterThanAbsoluteMaximum
                    If Value < MinValue Then Return WICElementValidationResult.Value_OOR_OK
                    If Value > MaxValue Then Return WICElementValidationResult.Value_OOR_Implausible
                    Return WICElementValidationResult.Value_OK
                ' The parent measurements, Gravida and Para land here; both limits are inclusive,
                ' so a value equal to MaxValue is OK.
                Case Else
                    If Value < AbsoluteMinValue Then Return WICElementValidationResult.IllegalBelowRange
                    If Value > AbsoluteMaxValue Then Return WICElementValidationResult.IllegalAboveRange
                    If Value < MinValue Then Return WICElementValidationResult.BelowRange
                    If Value > MaxValue Then Return WICElementValidationResult.AboveRange
                    Return WICElementValidationResult.OK
            End Select
        End Function

        ''' <summary>True for the elements measured in standard units (inches, ounces).</summary>
        Friend ReadOnly Property IsStandardElement As Boolean
            Get
                ' False for the centimetre and kilogram elements and for WomanAgeRange, Gravida
                ' and Para; the unit helpers read it to learn which unit the stored limits are in.
                Return WICElementID = WICElement.PARENT1HEIGHT OrElse WICElementID = WICElement.PARENT1WEIGHTOZ OrElse
                       WICElementID = WICElement.AnthroHeightInches OrElse WICElementID = WICElement.AnthroWeightOunces
            End Get
        End Property

    End Class

    ''' <summary>A range limit as the validation messages show it, in standard or metric units.</summary>
    Public Class WICElementRangeValue

        Public Sub New(StandardAmount As Decimal, StandardUnit As String, MetricAmount As Decimal, MetricUnit As String)
            Me.StandardAmount = StandardAmount
            Me.StandardUnit = StandardUnit
            Me.MetricAmount = MetricAmount
            Me.MetricUnit = MetricUnit
        End Sub

        Public ReadOnly Property StandardAmount As Decimal
        Public ReadOnly Property StandardUnit As String
        Public ReadOnly Property MetricAmount As Decimal
        Public ReadOnly Property MetricUnit As String

        ''' <summary>
        ''' The 0.## format keeps at most two decimals and drops trailing zeros, in the current
        ''' culture: StandardAmount 19.6850 with in gives 19.69 in, MetricAmount 50.00 with cm gives
        ''' 50 cm.
        ''' </summary>
        Public Function DisplayString(IsStandard As Boolean) As String
            Return If(IsStandard, String.Format("{0:0.##} {1}", StandardAmount, StandardUnit), String.Format("{0:0.##} {1}", MetricAmount, MetricUnit))
        End Function

    End Class

    ''' <summary>A validation result whose limits are shown both in standard and in metric units.</summary>
    Public MustInherit Class WICElementValidationResultUnitHelper

        ''' <summary>
        ''' Converts only the plausible MinValue and MaxValue into both units, not the absolute
        ''' limits: a stored metric height of 50 cm becomes 50 / 2.54 = 19.685 in and stays 50 cm,
        ''' while a standard 20 in stays 20 in and becomes 50.8 cm.
        ''' </summary>
        Protected Sub New(Validation As WICElementRangeValidation, StandardUnit As String, MetricUnit As String, MetricPerStandard As Decimal)
            Result = Validation.Result
            Dim toStandard As Decimal = If(Validation.IsStandardElement, 1D, 1D / MetricPerStandard)
            Dim toMetric As Decimal = If(Validation.IsStandardElement, MetricPerStandard, 1D)
            StandardMinValue = New WICElementRangeValue(Validation.MinValue * toStandard, StandardUnit, Validation.MinValue * toMetric, MetricUnit)
            StandardMaxValue = New WICElementRangeValue(Validation.MaxValue * toStandard, StandardUnit, Validation.MaxValue * toMetric, MetricUnit)
            ' The metric properties hold the same objects as the standard ones, since each
            ' WICElementRangeValue already carries both units and DisplayString picks one.
            MetricMinValue = StandardMinValue
            MetricMaxValue = StandardMaxValue
        End Sub

        Public ReadOnly Property Result As WICElementValidationResult
        Public ReadOnly Property StandardMinValue As WICElementRangeValue
        Public ReadOnly Property StandardMaxValue As WICElementRangeValue
        Public ReadOnly Property MetricMinValue As WICElementRangeValue
        Public ReadOnly Property MetricMaxValue As WICElementRangeValue

    End Class

    Public Class WICElementValidationResultHeightHelper
        Inherits WICElementValidationResultUnitHelper

        Public Sub New(Validation As WICElementRangeValidation)
            ' 2.54 centimetres per inch.
            MyBase.New(Validation, "in", "cm", 2.54D)
        End Sub
    End Class

    Public Class WICElementValidationResultWeightHelper
        Inherits WICElementValidationResultUnitHelper

        Public Sub New(Validation As WICElementRangeValidation)
            ' Kilograms per ounce, so an ounce limit of 100 shows as about 2.83 kg.
            MyBase.New(Validation, "oz", "kg", 0.028349523125D)
        End Sub
    End Class

    ''' <summary>An age validation result; its limits, in years, are the absolute ones outside which the age is impossible.</summary>
    Public Class WICElementValidationResultAgeHelper

        ''' <summary>
        ''' Only the absolute limits are used, turned from months to whole years by rounding down:
        ''' AbsoluteMinValue 150 gives 12, AbsoluteMaxValue 600 gives 50.
        ''' </summary>
        Public Sub New(Validation As WICElementRangeValidation)
            Result = Validation.Result
            MinValue = Math.Floor(Validation.AbsoluteMinValue / 12D)
            MaxValue = Math.Floor(Validation.AbsoluteMaxValue / 12D)
        End Sub

        Public ReadOnly Property Result As WICElementValidationResult
        Public ReadOnly Property MinValue As Decimal
        Public ReadOnly Property MaxValue As Decimal

    End Class

End Namespace
