Namespace Tormevo.Model

    ''' <summary>
    ''' App role record, as the view models read it.
    ''' </summary>
    Public Class AppRole
        Inherits ModelBase

    End Class

End Namespace
