Namespace Tormevo.Model
    ''' <summary>
    ''' Medicaid Billing Detail Filter record, as the view models read it.
    ''' </summary>
    Public Class MedicaidBillingDetailFilter
        Public Property Statuses As List(Of Lookup.MedicaidBillingDetailStatus.Status)
        Public Property StateAgencyID As Integer
        Public Property lkThirdPartyBillingParty As Integer?
        Public Property BillingFileID As Integer?
        Public Property IndividualID As Integer?
        Public Property ResponseCode As String
    End Class
End Namespace
