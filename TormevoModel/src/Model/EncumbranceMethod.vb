Namespace Tormevo.Model

    ''' <summary>
    ''' Encumbrance method record, as the view models read it.
    ''' </summary>
    Public Class EncumbranceMethod
        Inherits ModelBase

    End Class

End Namespace
