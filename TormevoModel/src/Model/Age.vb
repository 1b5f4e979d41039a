Namespace Tormevo.Model

    ''' <summary>
    ''' Age: data passed between the view models and the data services.
    ''' </summary>
    Public Class Age

    End Class

End Namespace
