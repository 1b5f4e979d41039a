Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Medicaid Verification Response lookup value, as the view models read it.
    ''' </summary>
    Public Class MedicaidVerificationResponse
        Inherits LookupBase
    End Class
End Namespace
