Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market category eligibility record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketCategoryEligibility
        Inherits ModelBase

        Public Property FarmersMarketAgeCategory As Lookup.FarmersMarketAgeCategory
        Public Property MaximumBenefit As String
        Public Property WICCategory As Lookup.WICCategory

    End Class

End Namespace
