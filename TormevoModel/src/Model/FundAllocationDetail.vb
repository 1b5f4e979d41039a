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

    End Class

End Namespace
