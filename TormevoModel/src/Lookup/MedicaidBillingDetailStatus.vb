Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Medicaid Billing Detail Status lookup value, as the view models read it.
    ''' </summary>
    Public Class MedicaidBillingDetailStatus
        Inherits LookupBase

        Public Enum Status
            Sent
            Paid
            Hold
            Resend
            Exception
            Void
        End Enum
    End Class
End Namespace
