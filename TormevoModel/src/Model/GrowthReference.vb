Namespace Tormevo.Model

    ''' <summary>The growth measures a growth chart compares a child's measurements with.</summary>
    Public Enum GrowthIndicator
        ''' <summary>Weight (kg) by age in months.</summary>
        WeightForAge = 1
        ''' <summary>Recumbent length (to 24 months) or standing height (cm) by age in months.</summary>
        LengthForAge = 2
        ''' <summary>Head circumference (cm) by age in months.</summary>
        HeadCircumferenceForAge = 3
        ''' <summary>Weight (kg) by recumbent length or standing height in cm.</summary>
        WeightForLength = 4
        ''' <summary>Body mass index (kg/m²) by age in months.</summary>
        BMIForAge = 5
    End Enum

    ''' <summary>
    ''' One row of a growth reference: for a sex and an age (AgeInMonths) or a length (LengthInCms),
    ''' the L, M and S values of the measure's distribution (Box-Cox power, median, coefficient of
    ''' variation). The value at a standard score z is M(1 + LSz)^(1/L) (M e^(Sz) when L is 0); the
    ''' percentile curves C2 to C98 are the values at the normal distribution's 2nd to 98th percentile.
    ''' </summary>
    Public Class GrowthReference

        Public Property Indicator As GrowthIndicator
        Public Property Gender As Gender
        Public Property AgeInMonths As Double
        Public Property LengthInCms As Double
        Public Property L As Double
        Public Property M As Double
        Public Property S As Double

        ''' <summary>The measure's value at the standard score z.</summary>
        Public Function ValueAt(z As Double) As Double
            If Math.Abs(L) < 0.000001 Then Return M * Math.Exp(S * z)
            Return M * Math.Pow(1 + L * S * z, 1 / L)
        End Function

        ''' <summary>The standard score of a measured value.</summary>
        Public Function StandardScore(Value As Double) As Double
            If Math.Abs(L) < 0.000001 Then Return Math.Log(Value / M) / S
            Return (Math.Pow(Value / M, L) - 1) / (L * S)
        End Function

        ''' <summary>The percentile (0 to 100, one decimal) of a measured value, through the normal distribution (Statistics.Phi).</summary>
        Public Function Percentile(Value As Double) As Double
            Return Math.Round(Tormevo.Framework.Statistics.Phi(StandardScore(Value)).GetValueOrDefault() * 100, 1)
        End Function

        Public ReadOnly Property C2 As Double
            Get
                Return ValueAt(-2.0537)
            End Get
        End Property

        Public ReadOnly Property C5 As Double
            Get
                Return ValueAt(-1.6449)
            End Get
        End Property

        Public ReadOnly Property C10 As Double
            Get
                Return ValueAt(-1.2816)
            End Get
        End Property

        Public ReadOnly Property C25 As Double
            Get
                Return ValueAt(-0.6745)
            End Get
        End Property

        Public ReadOnly Property C75 As Double
            Get
                Return ValueAt(0.6745)
            End Get
        End Property

        Public ReadOnly Property C90 As Double
            Get
                Return ValueAt(1.2816)
            End Get
        End Property

        Public ReadOnly Property C95 As Double
            Get
                Return ValueAt(1.6449)
            End Get
        End Property

        Public ReadOnly Property C98 As Double
            Get
                Return ValueAt(2.0537)
            End Get
        End Property

    End Class

    ''' <summary>A row of the weight-for-age reference (0 to 24 months on the WHO infant charts).</summary>
    Public Class WHOWeightToAge
        Inherits GrowthReference
    End Class

    ''' <summary>A row of the length/stature-for-age reference.</summary>
    Public Class StatureToAge
        Inherits GrowthReference
    End Class

    ''' <summary>A row of the weight-for-length/stature reference.</summary>
    Public Class WeightToStature
        Inherits GrowthReference
    End Class

    ''' <summary>
    ''' The growth reference rows the growth charts draw their percentile curves from, by measure,
    ''' built once from the table in GrowthReferenceTable.
    ''' </summary>
    Public Class GrowthChartStatistics

        Private Shared s_Current As GrowthChartStatistics

        ''' <summary>The reference rows, loaded on first use.</summary>
        Public Shared ReadOnly Property Current As GrowthChartStatistics
            Get
                If s_Current Is Nothing Then s_Current = New GrowthChartStatistics()
                Return s_Current
            End Get
        End Property

        Public ReadOnly Property WHOWeightToAgeStatistics As List(Of WHOWeightToAge)
        Public ReadOnly Property StatureToAgeStatistics As List(Of StatureToAge)
        Public ReadOnly Property WeightToStatureStatistics As List(Of WeightToStature)
        Public ReadOnly Property HeadCircumferenceToAgeStatistics As List(Of GrowthReference)
        Public ReadOnly Property BMIToAgeStatistics As List(Of GrowthReference)

        Public Sub New()
            Dim rows = GrowthReferenceTable.Rows()
            WHOWeightToAgeStatistics = rows.Where(Function(r) r.Indicator = GrowthIndicator.WeightForAge).Select(Function(r) Copy(Of WHOWeightToAge)(r)).ToList()
            StatureToAgeStatistics = rows.Where(Function(r) r.Indicator = GrowthIndicator.LengthForAge).Select(Function(r) Copy(Of StatureToAge)(r)).ToList()
            WeightToStatureStatistics = rows.Where(Function(r) r.Indicator = GrowthIndicator.WeightForLength).Select(Function(r) Copy(Of WeightToStature)(r)).ToList()
            HeadCircumferenceToAgeStatistics = rows.Where(Function(r) r.Indicator = GrowthIndicator.HeadCircumferenceForAge).ToList()
            BMIToAgeStatistics = rows.Where(Function(r) r.Indicator = GrowthIndicator.BMIForAge).ToList()
        End Sub

        Private Shared Function Copy(Of T As {GrowthReference, New})(Row As GrowthReference) As T
            Return New T With {.Indicator = Row.Indicator, .Gender = Row.Gender, .AgeInMonths = Row.AgeInMonths, .LengthInCms = Row.LengthInCms, .L = Row.L, .M = Row.M, .S = Row.S}
        End Function

        ''' <summary>The reference row of the measure and sex nearest to the age (or length) given; Nothing when the measure has none.</summary>
        Public Function Nearest(Indicator As GrowthIndicator, Gender As Gender, X As Double) As GrowthReference
            Dim all As IEnumerable(Of GrowthReference)
            Select Case Indicator
                Case GrowthIndicator.WeightForAge : all = WHOWeightToAgeStatistics
                Case GrowthIndicator.LengthForAge : all = StatureToAgeStatistics
                Case GrowthIndicator.WeightForLength : all = WeightToStatureStatistics
                Case GrowthIndicator.HeadCircumferenceForAge : all = HeadCircumferenceToAgeStatistics
                Case Else : all = BMIToAgeStatistics
            End Select
            Return all.Where(Function(r) r.Gender = Gender).OrderBy(Function(r) Math.Abs(If(Indicator = GrowthIndicator.WeightForLength, r.LengthInCms, r.AgeInMonths) - X)).FirstOrDefault()
        End Function

    End Class

End Namespace
