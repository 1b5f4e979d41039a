Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail record, as the view models read it.
    ''' </summary>
    Public Class FundAllocationDetail
        Inherits ModelBase

    End Class

End Namespace
