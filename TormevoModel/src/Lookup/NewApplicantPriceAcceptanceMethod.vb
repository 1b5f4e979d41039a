Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' New Applicant Price Acceptance Method lookup value, as the view models read it.
    ''' </summary>
    Public Class NewApplicantPriceAcceptanceMethod
        Inherits LookupBase
    End Class
End Namespace
