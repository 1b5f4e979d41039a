Namespace Tormevo.Model

    ''' <summary>
    ''' A local agency's amounts in a named caseload trial allocation of a fiscal year.
    ''' </summary>
    Public Class CaseloadTrialLocalAgency
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        Public Property AllocationName As String
        Public Property Version As String
        Public Property LocalAgencyID As Integer
        Public Property AllocationAmount As Decimal?
        Public Property CalculatedAllocationAmount As Decimal?

    End Class

End Namespace
