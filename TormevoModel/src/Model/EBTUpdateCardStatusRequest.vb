Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update card status request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateCardStatusRequest

    End Class

End Namespace
