Namespace Tormevo.Model

    ''' <summary>
    ''' Card issuance record, as the view models read it.
    ''' </summary>
    Public Class CardIssuance
        Inherits ModelBase

    End Class

End Namespace
