Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail clinic record, as the view models read it.
    ''' </summary>
    Public Class FundAllocationDetailClinic
        Inherits ModelBase

        Public Property AllocationAmount As Decimal?
        Public Property ClinicID As Integer
        Public Property FundAllocationID As Integer

    End Class

End Namespace
