Namespace Tormevo.Model

    ''' <summary>
    ''' ABI search filter: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class ABISearchFilter

    End Class

End Namespace
