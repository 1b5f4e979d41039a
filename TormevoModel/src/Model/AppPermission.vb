Namespace Tormevo.Model

    ''' <summary>
    ''' App permission record, as the view models read it.
    ''' </summary>
    Public Class AppPermission
        Inherits ModelBase

    End Class

End Namespace
