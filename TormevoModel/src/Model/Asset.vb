Namespace Tormevo.Model

    ''' <summary>
    ''' Asset record, as the view models read it.
    ''' </summary>
    Public Class Asset
        Inherits ModelBase

    End Class

End Namespace
