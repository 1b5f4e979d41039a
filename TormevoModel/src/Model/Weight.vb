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
        Public Property OunceFractions As String
        Public Property AvailableFractionWeightStdValues As String
    End Class
End Namespace
