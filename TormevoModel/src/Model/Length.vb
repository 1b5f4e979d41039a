Namespace Tormevo.Model
    ''' <summary>
    ''' Length record, as the view models read it.
    ''' </summary>
    Public Class Length
        Inherits ModelBase

        Public Property TotalCentimeters As Decimal
        ''' <summary>The eighth-of-an-inch part beyond TotalInches: a key/name pair of AvailableFractionLengthStdValues.</summary>
        Public Property InchFractions As DictionaryEntry
        Public Property TotalInches As Decimal
        Public Property TotalLengthInInches As Decimal

        ''' <summary>The fractions of an inch a length is read to, in eighths: key (the fraction) to name (as shown).</summary>
        Public Shared ReadOnly Property AvailableFractionLengthStdValues As New Specialized.OrderedDictionary From {
            {0D, "0"}, {0.125D, "1/8"}, {0.25D, "1/4"}, {0.375D, "3/8"}, {0.5D, "1/2"}, {0.625D, "5/8"}, {0.75D, "3/4"}, {0.875D, "7/8"}}

        ''' <summary>Centimeters in an inch.</summary>
        Public Const CentimetersPerInch As Decimal = 2.54D

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A length as entered: in standard units LargeValue feet, SmallValue inches and Fraction (a
        ''' key of AvailableFractionLengthStdValues) of an inch; in metric units LargeValue
        ''' centimeters and SmallValue millimeters. Every other unit is worked out from it.
        ''' </summary>
        Public Sub New(Type As MeasurementType, LargeValue As Decimal, Optional SmallValue As Decimal = 0D, Optional Fraction As Decimal = 0D)
            If Type = MeasurementType.Standard Then
                TotalInches = LargeValue * 12D + SmallValue + Fraction
                TotalCentimeters = TotalInches * CentimetersPerInch
            Else
                TotalCentimeters = LargeValue + SmallValue / 10D
                TotalInches = Math.Floor(TotalCentimeters / CentimetersPerInch * 8D) / 8D
            End If
            TotalLengthInInches = TotalInches
            Dim part As Decimal = Math.Floor((TotalInches - Math.Truncate(TotalInches)) * 8D) / 8D
            For Each _Entry As DictionaryEntry In AvailableFractionLengthStdValues
                If CDec(_Entry.Key) = part Then InchFractions = _Entry
            Next
        End Sub

        ''' <summary>The length in centimeters (0 when not measured).</summary>
        Public Property Length As Decimal
            Get
                Return TotalCentimeters
            End Get
            Set(value As Decimal)
                TotalCentimeters = value
            End Set
        End Property

        ''' <summary>Whole feet of TotalInches.</summary>
        Public ReadOnly Property Feet As Integer
            Get
                Return CInt(Math.Truncate(TotalInches / 12D))
            End Get
        End Property

        ''' <summary>The inches beyond the whole feet.</summary>
        Public ReadOnly Property Inches As Decimal
            Get
                Return TotalInches - Feet * 12D
            End Get
        End Property

        ''' <summary>A length was measured.</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return TotalCentimeters > 0
            End Get
        End Property
    End Class
End Namespace
