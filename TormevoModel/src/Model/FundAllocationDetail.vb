Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail record, as the view models read it.
    ''' </summary>
    Public Class FundAllocationDetail
        Inherits ModelBase

        Public Property AllocationAmount As Decimal?
        Public Property FundAllocationID As Integer
        Public Property LocalAgency As LocalAgency
        Public Property LocalAgencyID As Integer

        ''' <summary>The amount the allocation formula gives the local agency (AllocationAmount is what was set).</summary>
        Public Property CalculatedAllocationAmount As Decimal
    End Class

End Namespace
