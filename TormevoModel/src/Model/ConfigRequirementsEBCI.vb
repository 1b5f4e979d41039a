Namespace Tormevo.Model

    ''' <summary>
    ''' Config requirements ebci: data passed between the view models and the data services.
    ''' </summary>
    Public Class ConfigRequirementsEBCI

    End Class

End Namespace
