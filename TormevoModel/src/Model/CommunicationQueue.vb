Namespace Tormevo.Model

    ''' <summary>
    ''' Communication queue record, as the view models read it.
    ''' </summary>
    Public Class CommunicationQueue
        Inherits ModelBase

    End Class

End Namespace
