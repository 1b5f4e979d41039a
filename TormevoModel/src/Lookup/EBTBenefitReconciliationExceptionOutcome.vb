Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' EBT benefit reconciliation exception outcome lookup item.
    ''' </summary>
    Public Class EBTBenefitReconciliationExceptionOutcome
        Inherits LookupBase

    End Class

End Namespace
