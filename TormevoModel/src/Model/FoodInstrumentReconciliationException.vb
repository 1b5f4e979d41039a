Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument reconciliation exception record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentReconciliationException
        Inherits ModelBase

    End Class

End Namespace
