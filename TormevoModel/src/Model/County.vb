Namespace Tormevo.Model

    ''' <summary>
    ''' County record, as the view models read it.
    ''' </summary>
    Public Class County
        Inherits ModelBase

    End Class

End Namespace
