Namespace Tormevo.Model

    ''' <summary>
    ''' Data service base: data passed between the view models and the data services.
    ''' </summary>
    Public Class DataServiceBase

    End Class

End Namespace
