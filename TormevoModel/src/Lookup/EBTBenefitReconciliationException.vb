Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' EBT benefit reconciliation exception lookup item.
    ''' </summary>
    Public Class EBTBenefitReconciliationException
        Inherits LookupBase

    End Class

End Namespace
