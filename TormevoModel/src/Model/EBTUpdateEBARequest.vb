Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update EBA request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateEBARequest

    End Class

End Namespace
