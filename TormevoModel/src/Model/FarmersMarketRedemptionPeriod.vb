Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market redemption period record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketRedemptionPeriod
        Inherits ModelBase

    End Class

End Namespace
