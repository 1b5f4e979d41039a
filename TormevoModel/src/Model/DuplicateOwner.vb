Namespace Tormevo.Model

    ''' <summary>
    ''' Duplicate owner record, as the view models read it.
    ''' </summary>
    Public Class DuplicateOwner
        Inherits ModelBase

    End Class

End Namespace
