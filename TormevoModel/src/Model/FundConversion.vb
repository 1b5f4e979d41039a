Namespace Tormevo.Model

    ''' <summary>
    ''' Fund conversion record, as the view models read it.
    ''' </summary>
    Public Class FundConversion
        Inherits ModelBase

    End Class

End Namespace
