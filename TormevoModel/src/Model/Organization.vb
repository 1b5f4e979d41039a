Namespace Tormevo.Model
    ''' <summary>
    ''' Organization record, as the view models read it.
    ''' </summary>
    Public Class Organization
        Inherits ModelBase

        Public Property PhysicalAddress As Address
        Public Property MailingAddress As Address
        Public Property ContactPerson As Person
        Public Property Name As String
        Public Property ContactPersonID As Integer
        Public Property PhysicalAddressID As Integer
        Public Property MailingAddressID As Integer
        Public Property ReferralType As Lookup.ReferralType
        Public Property TelephoneNumber As String
        Public Property WebsiteURL As String
        Public Property Comments As List(Of Comment)
        Public Property IsEligible As Boolean
        Public Property HoursOfOperations As List(Of HoursOfOperation)
        Public Property IsActive As Boolean
        Public Property Miles As String
        Public Shared Function GetOrganization(OrganizationID As Integer) As Organization
            Return DataServicesFactory.GetCommonDataService().GetOrganization(OrganizationID)
        End Function

        Public Property ReferralTypeID As Integer
    End Class
End Namespace
