Namespace Tormevo.Model

    ''' <summary>
    ''' App user calendar criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppUserCalendarCriteria

    End Class

End Namespace
