Namespace Tormevo.Model

    ''' <summary>
    ''' Child record, as the view models read it.
    ''' </summary>
    Public Class Child
        Inherits ModelBase

    End Class

End Namespace
