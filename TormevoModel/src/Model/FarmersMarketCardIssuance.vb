Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market card issuance record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketCardIssuance
        Inherits ModelBase

    End Class

End Namespace
