Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload trial allocation record, as the view models read it.
    ''' </summary>
    Public Class CaseloadTrialAllocation
        Inherits ModelBase

    End Class

End Namespace
