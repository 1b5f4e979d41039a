Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Food distribution rule lookup item.
    ''' </summary>
    Public Class FoodDistributionRule
        Inherits LookupBase

    End Class

End Namespace
