Namespace Tormevo.Model

    ''' <summary>
    ''' An application's anthro contact as the bio summary shows it: length, weight and BMI.
    ''' </summary>
    Public Class AnthroContactSummary

        Public Property Length As Length
        Public Property Weight As Weight
        Public Property BMI As Decimal

    End Class

End Namespace
