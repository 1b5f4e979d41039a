Namespace Tormevo.Model

    ''' <summary>
    ''' EBT response message: result passed between the view models and the data services.
    ''' </summary>
    Public Class EBTResponseMessage

    End Class

End Namespace
