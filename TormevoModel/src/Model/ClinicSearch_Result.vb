Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class ClinicSearch_Result

    End Class

End Namespace
