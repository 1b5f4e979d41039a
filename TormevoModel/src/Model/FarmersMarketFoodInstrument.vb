Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market food instrument record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketFoodInstrument
        Inherits ModelBase

    End Class

End Namespace
