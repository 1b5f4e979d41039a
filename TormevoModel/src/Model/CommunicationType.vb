Namespace Tormevo.Model

    ''' <summary>
    ''' Communication type record, as the view models read it.
    ''' </summary>
    Public Class CommunicationType
        Inherits ModelBase

    End Class

End Namespace
