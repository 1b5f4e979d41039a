Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload trial allocation record, as the view models read it.
    ''' </summary>
    Public Class CaseloadTrialAllocation
        Inherits ModelBase

        Public Property IsStateAllocation As Boolean
        Public Property LocalAgencyID As Integer
        Public Property StateAgencyID As Integer
        Public Property TrialAllocationName As String

    End Class

End Namespace
