Namespace Tormevo.Model

    ''' <summary>
    ''' Duplicate individual link record, as the view models read it.
    ''' </summary>
    Public Class DuplicateIndividualLink
        Inherits ModelBase

    End Class

End Namespace
