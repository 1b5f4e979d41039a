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
