Namespace Tormevo.Model

    ''' <summary>
    ''' App user search filter: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppUserSearchFilter

    End Class

End Namespace
