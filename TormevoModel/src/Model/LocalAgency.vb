Namespace Tormevo.Model
    ''' <summary>
    ''' Local Agency record, as the view models read it.
    ''' </summary>
    Public Class LocalAgency
        Inherits ModelBase

        Public Property LocalAgencyName As String
        Public Property DisplayName As String
        Public Property StateAgencyID As Integer
        Public Property ContactPerson As String
        Public Property PhysicalAddress As Address
        Public Property Clinics As List(Of Clinic)
        Public Property MailingAddress As Address
        Public Property AlternateId As String
        Public Property Telephone As String
        Public Property StateAgency As StateAgency
        Public Property EmailAddress As String
        Public Property IsCorporate As Boolean
        Public Property FinanceBillingCode As String
    End Class
End Namespace
