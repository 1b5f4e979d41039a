Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Parent record, as the view models read it.
    ''' </summary>
    Public Class VendorParent
        Inherits ModelBase

        Public Property MailingAddress As Address
        Public Property PhysicalAddress As Address
        Public Property OfficeFax As String
        Public Property OfficePhone As String
        Public Property Name As String
        Public Property FederalTaxId As String
        Public Property OfficePhoneID As Integer
        Public Property OfficeFaxNumberID As Integer
        Public Property OfficeEmailAddress As String
        Public Property CorporateBankInfoes As List(Of CorporateBankInfo)
        Public Property VendorContactPersons As List(Of VendorContactPerson)
        Public Property VendorParentOwners As String
        Public Property MailingAddressID As Integer
        Public Property PhysicalAddressID As Integer
        Public Property CommunicationPreferenceID As Integer
        Public Property IsApproved As Boolean
        Public Property CommunicationPreference As Lookup.CommunicationPreference
    End Class
End Namespace
