Namespace Tormevo.Model
    ''' <summary>
    ''' Weight record, as the view models read it.
    ''' </summary>
    Public Class Weight
        Inherits ModelBase

        Public Property TotalWeightInGrams As Decimal
        Public Property Pounds As Decimal
        Public Property Ounces As Decimal
        Public Property Grams As Decimal
        Public Property Kilograms As Decimal
        Public Property TotalWeightInOunces As Decimal
        Public Property TotalWeightInKiloGrams As Decimal
        ''' <summary>The eighth-of-an-ounce part beyond the whole ounces: a key/name pair of AvailableFractionWeightStdValues.</summary>
        Public Property OunceFractions As DictionaryEntry

        ''' <summary>The fractions of an ounce a weight is read to, in eighths: key (the fraction) and name (as shown).</summary>
        Public Shared ReadOnly Property AvailableFractionWeightStdValues As New List(Of DictionaryEntry) From {
            New DictionaryEntry(0D, "0"), New DictionaryEntry(0.125D, "1/8"), New DictionaryEntry(0.25D, "1/4"), New DictionaryEntry(0.375D, "3/8"),
            New DictionaryEntry(0.5D, "1/2"), New DictionaryEntry(0.625D, "5/8"), New DictionaryEntry(0.75D, "3/4"), New DictionaryEntry(0.875D, "7/8")}

        ''' <summary>Grams in an ounce.</summary>
        Public Const GramsPerOunce As Decimal = 28.349523125D

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A weight as entered: in standard units LargeValue pounds, SmallValue ounces and Fraction
        ''' (a key of AvailableFractionWeightStdValues) of an ounce; in metric units LargeValue
        ''' kilograms and SmallValue grams. Every other unit is worked out from it.
        ''' </summary>
        Public Sub New(Type As MeasurementType, LargeValue As Decimal, Optional SmallValue As Decimal = 0D, Optional Fraction As Decimal = 0D)
            If Type = MeasurementType.Standard Then
                SetTotalOunces(LargeValue * 16D + SmallValue + Fraction)
            Else
                SetTotalGrams(LargeValue * 1000D + SmallValue)
            End If
        End Sub

        ''' <summary>The weight in grams (0 when not measured).</summary>
        Public ReadOnly Property Weight As Decimal
            Get
                Return TotalWeightInGrams
            End Get
        End Property

        ''' <summary>A weight was measured.</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return TotalWeightInGrams > 0
            End Get
        End Property

        ''' <summary>Sets every unit from a total in ounces; the metric parts are rounded to whole grams.</summary>
        Private Sub SetTotalOunces(TotalOunces As Decimal)
            TotalWeightInOunces = TotalOunces
            TotalWeightInGrams = Math.Round(TotalOunces * GramsPerOunce, 0)
            SetStandardParts(TotalOunces)
            SetMetricParts(TotalWeightInGrams)
        End Sub

        ''' <summary>Sets every unit from a total in grams; the ounces are read to the nearest eighth below.</summary>
        Private Sub SetTotalGrams(TotalGrams As Decimal)
            TotalWeightInGrams = TotalGrams
            TotalWeightInOunces = TotalGrams / GramsPerOunce
            SetStandardParts(Math.Floor(TotalWeightInOunces * 8D) / 8D)
            SetMetricParts(TotalGrams)
        End Sub

        Private Sub SetStandardParts(TotalOunces As Decimal)
            Pounds = Math.Truncate(TotalOunces / 16D)
            Ounces = Math.Truncate(TotalOunces - Pounds * 16D)
            Dim fraction As Decimal = Math.Floor((TotalOunces - Pounds * 16D - Ounces) * 8D) / 8D
            OunceFractions = AvailableFractionWeightStdValues.FirstOrDefault(Function(_Entry) CDec(_Entry.Key) = fraction)
        End Sub

        Private Sub SetMetricParts(TotalGrams As Decimal)
            TotalWeightInKiloGrams = TotalGrams / 1000D
            Kilograms = Math.Truncate(TotalGrams / 1000D)
            Grams = Math.Truncate(TotalGrams - Kilograms * 1000D)
        End Sub
    End Class
End Namespace
