Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Parent record, as the view models read it.
    ''' </summary>
    Public Class VendorParent
        Inherits ModelBase

        Public Property MailingAddress As Address
        Public Property PhysicalAddress As Address
        Public Property OfficeFax As Phone
        Public Property OfficePhone As Phone
        Public Property Name As String
        Public Property FederalTaxId As String
        ''' <summary>
        ''' These two IDs are nullable, so a parent can have no office phone or fax.
        ''' MailingAddressID and PhysicalAddressID below are plain Integers and read 0 when unset.
        ''' </summary>
        Public Property OfficePhoneID As Integer?
        Public Property OfficeFaxNumberID As Integer?
        Public Property OfficeEmailAddress As String
        ''' <summary>
        ''' These lists start empty on each new instance, so items can be added without a null
        ''' check. The setters still accept Nothing, which is why the delete methods below use ?.
        ''' </summary>
        Public Property CorporateBankInfoes As New List(Of CorporateBankInfo)
        Public Property VendorContactPersons As New List(Of VendorContactPerson)
        Public Property VendorParentOwners As New List(Of VendorParentOwner)
        Public Property MailingAddressID As Integer
        Public Property PhysicalAddressID As Integer
        Public Property CommunicationPreferenceID As Integer
        ''' <summary>
        ''' GetvendorParentAll returns only parents with this flag set.
        ''' GetVendorParentAllWithUnapproved returns them all.
        ''' </summary>
        Public Property IsApproved As Boolean
        Public Property CommunicationPreference As Lookup.CommunicationPreference

        Public Shared Function GetVendorParent(ID As Integer) As VendorParent
            Return DataServicesFactory.GetVendorDataservice().GetVendorParent(ID)
        End Function

        ''' <summary>The approved corporate parents.</summary>
        Public Shared Function GetvendorParentAll() As List(Of VendorParent)
            ' The approval filter runs in memory after every parent has been fetched.
            Return DataServicesFactory.GetVendorDataservice().GetVendorParentAll().Where(Function(p) p.IsApproved).ToList()
        End Function

        Public Shared Function GetVendorParentAllWithUnapproved() As List(Of VendorParent)
            Return DataServicesFactory.GetVendorDataservice().GetVendorParentAll()
        End Function

        ''' <summary>The other parents with the same name or federal tax ID as that one.</summary>
        Public Shared Function GetVendorParentExistingMatches(VendorParentID As Integer) As List(Of VendorParent)
            Dim parent = GetVendorParent(VendorParentID)
            ' An unknown ID gives an empty list, not Nothing.
            If parent Is Nothing Then Return New List(Of VendorParent)
            ' Candidates include unapproved parents, and the parent itself is excluded by ID.
            ' Names are compared ignoring case, and two parents that both have no name count as
            ' matching. Tax IDs are compared exactly, and only when this parent has one. Example:
            ' parent 5 "North Market", tax 12-345; parent 8 "NORTH MARKET" matches by name; parent
            ' 9 "Other" with 12-345 matches by tax ID.
            Return GetVendorParentAllWithUnapproved().Where(Function(p) p.ID <> parent.ID AndAlso
                (String.Equals(p.Name, parent.Name, StringComparison.OrdinalIgnoreCase) OrElse (Not String.IsNullOrEmpty(parent.FederalTaxId) AndAlso p.FederalTaxId = parent.FederalTaxId))).ToList()
        End Function

        ''' <summary>Deletes the parents not approved that no vendor belongs to.</summary>
        Public Shared Sub DeleteUnapprovedAndUnassociatedVendorParents()
            DataServicesFactory.GetVendorDataservice().DeleteUnapprovedAndUnassociatedVendorParents()
        End Sub

        ''' <summary>Saves the parent with its contacts and owners and returns it as stored.</summary>
        Public Function Save() As VendorParent
            Return DataServicesFactory.GetVendorDataservice().SaveVendorParent(Me)
        End Function

        Public Sub DeleteVendorContact(Contact As VendorContactPerson)
            ' Removing from the list drops the contact from this parent in memory. Only a contact
            ' with a nonzero ID, meaning one already stored, is also deleted through the service.
            VendorContactPersons?.Remove(Contact)
            If Contact.ID <> 0 Then DataServicesFactory.GetVendorDataservice().DeleteVendorContactPerson(Contact.ID)
        End Sub

        Public Sub DeleteVendorParentOwner(Owner As VendorParentOwner)
            ' Follows the same order as DeleteVendorContact: remove from the local list, then
            ' delete from storage only when the owner has an ID.
            VendorParentOwners?.Remove(Owner)
            If Owner.ID <> 0 Then DataServicesFactory.GetVendorDataservice().DeleteVendorParentOwner(Owner.ID)
        End Sub

        Public Sub InsertOrUpdateVendorParentOwner(Owner As VendorParentOwner)
            ' The owner takes this parent's current ID, so the parent needs its ID before owners
            ' are saved this way. The owner is not added to VendorParentOwners.
            Owner.VendorParentID = ID
            ' The ID the service returns is kept on the owner, so later calls work with the stored
            ' record.
            Owner.ID = DataServicesFactory.GetVendorDataservice().SaveVendorParentOwner(Owner)
        End Sub
    End Class
End Namespace
