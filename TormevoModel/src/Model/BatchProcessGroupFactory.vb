Namespace Tormevo.Model

    ''' <summary>
    ''' Batch process group factory: data passed between the view models and the data services.
    ''' </summary>
    Public Class BatchProcessGroupFactory

    End Class

End Namespace
