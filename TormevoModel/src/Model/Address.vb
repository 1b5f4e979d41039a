Namespace Tormevo.Model

    ''' <summary>
    ''' Address record, as the view models read it.
    ''' </summary>
    Public Class Address
        Inherits ModelBase

    End Class

End Namespace
