Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market location eligibility record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketLocationEligibility
        Inherits ModelBase

    End Class

End Namespace
