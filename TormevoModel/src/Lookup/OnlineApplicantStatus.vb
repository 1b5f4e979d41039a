Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Online Applicant Status lookup value, as the view models read it.
    ''' </summary>
    Public Class OnlineApplicantStatus
        Inherits LookupBase
    End Class
End Namespace
