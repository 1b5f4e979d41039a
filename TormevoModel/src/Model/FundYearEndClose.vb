Namespace Tormevo.Model

    ''' <summary>
    ''' Fund year end close record, as the view models read it.
    ''' </summary>
    Public Class FundYearEndClose
        Inherits ModelBase

    End Class

End Namespace
