Namespace Tormevo.Model

    ''' <summary>
    ''' Case sanction record, as the view models read it.
    ''' </summary>
    Public Class CaseSanction
        Inherits ModelBase

    End Class

End Namespace
