Namespace Tormevo.Model
    ''' <summary>
    ''' Woman Anthropometric Contact History Item record, as the view models read it.
    ''' </summary>
    Public Class WomanAnthropometricContactHistoryItem
        Public Property Contact As WomanAnthropometricContact
        Public Property CurrentAnthropometricContact As WomanAnthropometricContact
        Public Property Parent1Weight As Weight
        Public Property MeasurementDate As Date
        Public Property WeightInGrams As Decimal
        Public Property HeightInCentimeters As Decimal
        Public Property ContactDate As Date
        Public Property Parent1Height As Decimal
    End Class
End Namespace
