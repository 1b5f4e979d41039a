Namespace Tormevo.Model

    ''' <summary>
    ''' Adjunct detail record, as the view models read it.
    ''' </summary>
    Public Class AdjunctDetail
        Inherits ModelBase

    End Class

End Namespace
