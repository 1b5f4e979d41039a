Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component rebate contract change record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentRebateContractChange
        Inherits ModelBase

    End Class

End Namespace
