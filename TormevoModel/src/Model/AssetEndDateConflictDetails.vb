Namespace Tormevo.Model

    ''' <summary>
    ''' Asset end date conflict details: result passed between the view models and the data services.
    ''' </summary>
    Public Class AssetEndDateConflictDetails

    End Class

End Namespace
