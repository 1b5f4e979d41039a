Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market category eligibility record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketCategoryEligibility
        Inherits ModelBase

    End Class

End Namespace
