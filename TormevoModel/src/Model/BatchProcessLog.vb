Namespace Tormevo.Model

    ''' <summary>
    ''' Batch process log record, as the view models read it.
    ''' </summary>
    Public Class BatchProcessLog
        Inherits ModelBase

    End Class

End Namespace
