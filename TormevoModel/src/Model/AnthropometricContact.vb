Namespace Tormevo.Model

    ''' <summary>
    ''' A height and weight contact; the base of the woman's.
    ''' </summary>
    <KnownType(GetType(WomanAnthropometricContact))>
    <KnownType(GetType(ChildAnthropometricContact))>
    Public Class AnthropometricContact
        Inherits ModelBase

        Public Property Height As Length
        Public Property Weight As Weight

        ''' <summary>This contact's body mass index (see GetBMI).</summary>
        Public Function BMI(IsMeasurementStandard As Boolean) As Decimal
            Return GetBMI(Height, Weight, IsMeasurementStandard)
        End Function

        ''' <summary>
        ''' Body mass index to one decimal: 703 x pounds / inches² when measured in standard units,
        ''' kilograms / metres² in metric. 0 when the height or weight is missing.
        ''' </summary>
        Public Shared Function GetBMI(Height As Length, Weight As Weight, IsMeasurementStandard As Boolean) As Decimal
            If Height Is Nothing OrElse Weight Is Nothing Then Return 0
            If IsMeasurementStandard Then
                If Height.TotalInches <= 0 Then Return 0
                Return Math.Round(703D * (Weight.TotalWeightInOunces / 16D) / (Height.TotalInches * Height.TotalInches), 1)
            End If
            Dim metres As Decimal = Height.TotalCentimeters / 100D
            If metres <= 0 Then Return 0
            Return Math.Round(Weight.TotalWeightInKiloGrams / (metres * metres), 1)
        End Function

    End Class

End Namespace
