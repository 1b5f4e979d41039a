Namespace Tormevo.Model

    ''' <summary>
    ''' Family record, as the view models read it.
    ''' </summary>
    Public Class Family
        Inherits ModelBase

    End Class

End Namespace
