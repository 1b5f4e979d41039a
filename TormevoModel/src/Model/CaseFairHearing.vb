Namespace Tormevo.Model

    ''' <summary>
    ''' Case fair hearing record, as the view models read it.
    ''' </summary>
    Public Class CaseFairHearing
        Inherits ModelBase

    End Class

End Namespace
