Namespace Tormevo.Model

    ''' <summary>
    ''' Alert family record, as the view models read it.
    ''' </summary>
    Public Class AlertFamily
        Inherits ModelBase

    End Class

End Namespace
