Namespace Tormevo.Model

    ''' <summary>
    ''' Checkout record, as the view models read it.
    ''' </summary>
    Public Class Checkout
        Inherits ModelBase

    End Class

End Namespace
