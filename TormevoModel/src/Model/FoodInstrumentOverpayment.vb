Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument overpayment record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentOverpayment
        Inherits ModelBase

    End Class

End Namespace
