Namespace Tormevo.Model

    ''' <summary>
    ''' Family search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class FamilySearch_Result

    End Class

End Namespace
