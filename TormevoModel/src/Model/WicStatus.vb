Namespace Tormevo.Model

    ''' <summary>A participant's WIC status; its name is what Individual.GetWICStatusName is given.</summary>
    Public Enum WicStatus
        PendingCertification
        Certified
        CertifiedTemped
        CertConflict
        Participating
        Not_participating
        Over_income
        Active
        ActiveExtended
        Expired
        Terminated
        Closed
        Deleted
    End Enum

End Namespace
