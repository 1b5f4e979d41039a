Namespace Tormevo.Model

    ''' <summary>
    ''' EBT benefit reconciliation exception helper class: data passed between the view models and the data services.
    ''' </summary>
    Public Class EBTBenefitReconciliationExceptionHelperClass

        Public Property EBTBenefitActivity As EBTBenefitActivity
        Public Property EBTBenefitReconciliationException As Lookup.EBTBenefitReconciliationException
        Public Property FamilyID As Integer
        Public Property ParentGurardianName As String
        Public Property SerialNumber As String

    End Class

End Namespace
