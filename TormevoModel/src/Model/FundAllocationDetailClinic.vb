Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail clinic record, as the view models read it.
    ''' </summary>
    Public Class FundAllocationDetailClinic
        Inherits ModelBase

    End Class

End Namespace
