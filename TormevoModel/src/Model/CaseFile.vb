Namespace Tormevo.Model

    ''' <summary>
    ''' Case file record, as the view models read it.
    ''' </summary>
    Public Class CaseFile
        Inherits ModelBase

    End Class

End Namespace
