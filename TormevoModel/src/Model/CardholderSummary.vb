Namespace Tormevo.Model

    ''' <summary>
    ''' Cardholder summary: result passed between the view models and the data services.
    ''' </summary>
    Public Class CardholderSummary

    End Class

End Namespace
