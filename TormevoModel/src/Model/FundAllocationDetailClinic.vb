Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail clinic record, as the view models read it.
    ''' </summary>
    Public Class FundAllocationDetailClinic
        Inherits ModelBase

        Public Property AllocationAmount As Decimal?
        Public Property ClinicID As Integer
        Public Property FundAllocationID As Integer

        ''' <summary>The amount the allocation formula gives the clinic (AllocationAmount is what was set).</summary>
        Public Property CalculatedAllocationAmount As Decimal
    End Class

End Namespace
