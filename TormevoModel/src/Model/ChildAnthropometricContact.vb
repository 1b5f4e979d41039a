Namespace Tormevo.Model

    ''' <summary>
    ''' A child's height and weight contact; the birth measurement is shown as one too.
    ''' </summary>
    Public Class ChildAnthropometricContact
        Inherits AnthropometricContact

        ''' <summary>The child measured.</summary>
        Public Property ChildID As Integer
        Public Property MeasurementDate As Date
        Public Property ContactDate As Date
        ''' <summary>The length was measured lying down.</summary>
        Public Property IsLengthRecumbent As Boolean
        Public Property HeadCircumferenceInCentimeters As Decimal?
        Public Property lkHeightWeightDeferredReasonID As Integer?
        Public Property ScannedDocuments As New List(Of ScannedDocument)

        ''' <summary>The weight in grams (0 when there is none); setting it sets the weight.</summary>
        Public Property WeightInGrams As Decimal
            Get
                Return If(Weight Is Nothing, 0D, Weight.TotalWeightInGrams)
            End Get
            Set(value As Decimal)
                Weight = New Weight(MeasurementType.Metric, 0D, value)
            End Set
        End Property

        ''' <summary>The height in centimeters (0 when there is none); setting it sets the height.</summary>
        Public Property HeightInCentimeters As Decimal
            Get
                Return If(Height Is Nothing, 0D, Height.TotalCentimeters)
            End Get
            Set(value As Decimal)
                Height = New Length(MeasurementType.Metric, value)
            End Set
        End Property

        ''' <summary>The head circumference field shows when the system configuration requires it.</summary>
        Public Shared ReadOnly Property IsChildHCControlVisible As Boolean
            Get
                Return SystemConfiguration.Current IsNot Nothing AndAlso SystemConfiguration.Current.IsChildHCControlRequired
            End Get
        End Property

        ''' <summary>The birth weight (grams) recorded on the child's pregnancy outcome; Nothing when there is none.</summary>
        Public ReadOnly Property BirthWeightInGrams As Decimal?
            Get
                Dim outcome As PregnancyOutcome = BirthOutcome()
                Return If(outcome Is Nothing, Nothing, outcome.BirthWeightInGrams)
            End Get
        End Property

        ''' <summary>The birth length (centimeters) recorded on the child's pregnancy outcome; Nothing when there is none.</summary>
        Public ReadOnly Property BirthLengthInCentimeters As Decimal?
            Get
                Dim outcome As PregnancyOutcome = BirthOutcome()
                Return If(outcome Is Nothing, Nothing, outcome.BirthLengthInCentimeters)
            End Get
        End Property

        Private m_MeasuredChild As Child

        ''' <summary>The child measured: the child whose history holds the contact, else the stored child of ChildID.</summary>
        Friend Property MeasuredChild As Child
            Get
                If m_MeasuredChild Is Nothing AndAlso ChildID > 0 Then m_MeasuredChild = Child.LoadChild(ChildID)
                Return m_MeasuredChild
            End Get
            Set(value As Child)
                m_MeasuredChild = value
            End Set
        End Property

        ''' <summary>The child's age at the measurement in months (days / 30.4375), as the growth charts place it.</summary>
        Public ReadOnly Property AgeAtMeasurementInMonths As Double
            Get
                If MeasuredChild Is Nothing Then Return 0
                Return Math.Max(0, (MeasurementDate - MeasuredChild.DateOfBirth).TotalDays / 30.4375)
            End Get
        End Property

        ''' <summary>The age at the measurement as the growth chart grid shows it, e.g. "1 Years and 3 Months".</summary>
        Public ReadOnly Property AgeAtMeasurementDisplay As String
            Get
                If MeasuredChild Is Nothing Then Return String.Empty
                Dim age As New Age(MeasuredChild.DateOfBirth, MeasurementDate)
                Return age.AgeInYears & " Years and " & (age.AgeInMonths - age.AgeInYears * 12) & " Months"
            End Get
        End Property

        ''' <summary>
        ''' The age the percentiles of age are read at: under 24 months a child born at 37 weeks or
        ''' less is compared at his age counted from 40 weeks (the grid marks these "(A)").
        ''' </summary>
        Private ReadOnly Property AdjustedAgeInMonths As Double
            Get
                Dim weeks As Integer? = MeasuredChild?.PregnancyOutcome?.WeeksGestation
                If Not weeks.HasValue OrElse weeks.Value > 37 OrElse AgeAtMeasurementInMonths >= 24 Then Return AgeAtMeasurementInMonths
                Return Math.Max(0, AgeAtMeasurementInMonths - (40 - weeks.Value) * 7 / 30.4375)
            End Get
        End Property

        ''' <summary>
        ''' The percentile of Value (kg, cm or kg/m²) on the growth reference of the measure at X (age
        ''' in months, or length in cm for weight-for-length); Nothing when it was not measured.
        ''' </summary>
        Private Function GrowthPercentile(Indicator As GrowthIndicator, X As Double, Value As Decimal) As Double?
            If MeasuredChild Is Nothing OrElse Value <= 0 OrElse (Indicator = GrowthIndicator.WeightForLength AndAlso X <= 0) Then Return Nothing
            Dim reference = GrowthChartStatistics.Current.Nearest(Indicator, MeasuredChild.Gender, X)
            If reference Is Nothing Then Return Nothing
            Return reference.Percentile(Convert.ToDouble(Value))
        End Function

        ''' <summary>Weight-for-age percentile (at the adjusted age).</summary>
        Public ReadOnly Property WeightToAgePercentile As Double?
            Get
                Return GrowthPercentile(GrowthIndicator.WeightForAge, AdjustedAgeInMonths, WeightInGrams / 1000D)
            End Get
        End Property

        ''' <summary>Weight-for-age percentile at the age from birth.</summary>
        Public ReadOnly Property WHOWeightToAgePercentileNoAdjustment As Double?
            Get
                Return GrowthPercentile(GrowthIndicator.WeightForAge, AgeAtMeasurementInMonths, WeightInGrams / 1000D)
            End Get
        End Property

        ''' <summary>Length-for-age percentile (at the adjusted age).</summary>
        Public ReadOnly Property LengthToAgePercentile As Double?
            Get
                Return GrowthPercentile(GrowthIndicator.LengthForAge, AdjustedAgeInMonths, HeightInCentimeters)
            End Get
        End Property

        ''' <summary>Stature-for-age percentile (standing height, from 24 months).</summary>
        Public ReadOnly Property StatureToAgePercentile As Double?
            Get
                Return GrowthPercentile(GrowthIndicator.LengthForAge, AgeAtMeasurementInMonths, HeightInCentimeters)
            End Get
        End Property

        ''' <summary>Head circumference-for-age percentile (at the adjusted age).</summary>
        Public ReadOnly Property HCToAgePercentile As Double?
            Get
                Return GrowthPercentile(GrowthIndicator.HeadCircumferenceForAge, AdjustedAgeInMonths, HeadCircumferenceInCentimeters.GetValueOrDefault())
            End Get
        End Property

        ''' <summary>Weight-for-length percentile.</summary>
        Public ReadOnly Property WeightToLengthPercentile As Double?
            Get
                Return GrowthPercentile(GrowthIndicator.WeightForLength, Convert.ToDouble(HeightInCentimeters), WeightInGrams / 1000D)
            End Get
        End Property

        ''' <summary>BMI-for-age percentile, of the BMI worked out in the units given.</summary>
        Public ReadOnly Property BMIToAgePercentile(IsMeasurementStandard As Boolean) As Double?
            Get
                Return GrowthPercentile(GrowthIndicator.BMIForAge, AgeAtMeasurementInMonths, BMI(IsMeasurementStandard))
            End Get
        End Property

        ''' <summary>The growth reference is one table (GrowthReferenceTable), so the WHO percentiles and the weight-for-stature one are the ones above.</summary>
        Public ReadOnly Property WHOWeightToAgePercentile As Double?
            Get
                Return WeightToAgePercentile
            End Get
        End Property

        Public ReadOnly Property WHOLengthToAgePercentile As Double?
            Get
                Return LengthToAgePercentile
            End Get
        End Property

        Public ReadOnly Property WHOHCToAgePercentile As Double?
            Get
                Return HCToAgePercentile
            End Get
        End Property

        Public ReadOnly Property WHOWeightToLengthPercentile As Double?
            Get
                Return WeightToLengthPercentile
            End Get
        End Property

        Public ReadOnly Property WeightToStaturePercentile As Double?
            Get
                Return WeightToLengthPercentile
            End Get
        End Property

        Private Function BirthOutcome() As PregnancyOutcome
            If ChildID <= 0 Then Return Nothing
            Dim found As Child = Child.LoadChild(ChildID)
            Return If(found Is Nothing, Nothing, found.PregnancyOutcome)
        End Function

    End Class

End Namespace
