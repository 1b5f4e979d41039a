Namespace Tormevo.Model

    ''' <summary>
    ''' Application record, as the view models read it.
    ''' </summary>
    Public Class Application
        Inherits ModelBase

    End Class

End Namespace
