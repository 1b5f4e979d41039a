Namespace Tormevo.Model

    ''' <summary>
    ''' EBT benefit reconciliation exception helper class: data passed between the view models and the data services.
    ''' </summary>
    Public Class EBTBenefitReconciliationExceptionHelperClass

    End Class

End Namespace
