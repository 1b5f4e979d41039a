Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market redemption period record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketRedemptionPeriod
        Inherits ModelBase

        Public Property RedemptionPeriodStartDate As Date
        Public Property RedemptionPeriodEndDate As Date
    End Class

End Namespace
