Namespace Tormevo.Model

    ''' <summary>
    ''' EBT void transaction record, as the view models read it.
    ''' </summary>
    Public Class EBTVoidTransaction
        Inherits ModelBase

        Public Property EBTVoid As EBTVoid
        Public Property EBTVoidID As Integer?
        Public Property FoodInstrument As FoodInstrument
        Public Property SerialNumber As Object

    End Class

End Namespace
