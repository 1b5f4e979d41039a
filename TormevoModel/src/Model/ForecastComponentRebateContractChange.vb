Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component rebate contract change record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentRebateContractChange
        Inherits ModelBase

        Public Property ForecastComponent As ForecastComponent
        Public Property ForecastComponentID As Integer

        Public Property RebateContractID As Integer
    End Class

End Namespace
