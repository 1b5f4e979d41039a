Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation record, as the view models read it.
    ''' </summary>
    Public Class FundAllocation
        Inherits ModelBase

    End Class

End Namespace
