Namespace Tormevo.Model

    ''' <summary>
    ''' Corporate bank info record, as the view models read it.
    ''' </summary>
    Public Class CorporateBankInfo
        Inherits ModelBase

    End Class

End Namespace
