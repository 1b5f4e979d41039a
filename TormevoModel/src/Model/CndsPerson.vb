Namespace Tormevo.Model

    ''' <summary>
    ''' Cnds person record, as the view models read it.
    ''' </summary>
    Public Class CndsPerson
        Inherits ModelBase

    End Class

End Namespace
