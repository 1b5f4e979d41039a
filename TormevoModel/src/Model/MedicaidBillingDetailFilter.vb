Namespace Tormevo.Model
    ''' <summary>
    ''' Medicaid Billing Detail Filter record, as the view models read it.
    ''' </summary>
    Public Class MedicaidBillingDetailFilter
        ''' <summary>The detail statuses asked for; none means any.</summary>
        Public Property Statuses As New List(Of Lookup.MedicaidBillingDetailStatus.Status)
        Public Property StateAgencyID As Integer
        ''' <summary>The third-party billing party (its ID) asked for; Nothing for any.</summary>
        Public Property lkThirdPartyBillingParty As Integer?
        Public Property BillingFileID As Integer
        Public Property IndividualID As Integer
        Public Property ResponseCode As String
    End Class
End Namespace
