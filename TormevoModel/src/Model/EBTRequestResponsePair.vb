Namespace Tormevo.Model

    ''' <summary>
    ''' EBT request response pair: result passed between the view models and the data services.
    ''' </summary>
    Public Class EBTRequestResponsePair

    End Class

End Namespace
