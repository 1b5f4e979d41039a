Namespace Tormevo.Model

    ''' <summary>
    ''' Fund record, as the view models read it.
    ''' </summary>
    Public Class Fund
        Inherits ModelBase

    End Class

End Namespace
