Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization Site record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationSite
        Inherits ModelBase

        Public Property OutreachOrganizationID As Integer
        Public Property lkOutreachOrganizationSiteTypeID As Integer
        Public Property Name As String
        Public Property EmailAddress As String
        Public Property WebsiteURL As String
        Public Property IsMailAddressDifferent As Boolean
        Public Property MailAddress As Address
        ''' <summary>
        ''' The site's mailing, telephone and fax IDs are nullable, so Nothing marks an ID that is
        ''' not set.
        ''' </summary>
        Public Property MailingAddressID As Integer?
        Public Property TelephoneNumberID As Integer?
        Public Property TelephoneNumber As Phone
        Public Property FaxNumberID As Integer?
        Public Property FaxNumber As Phone
        Public Property PhysicalAddress As Address
        Public Property OutreachOrganizationHoursOfOperations As List(Of OutreachOrganizationHoursOfOperation)
        Public Property OutreachOrganizationContactPersons As List(Of OutreachOrganizationContactPerson)
        Public Shared Function GetOutreachOrganizationSiteByID(ID As Integer) As OutreachOrganizationSite
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationSiteByID(ID)
        End Function

        ''' <summary>Writes the site with its contacts, physical address and hours; returns the stored site.</summary>
        Public Function InsertOrUpdateOutreachOrganizationSite(ContactPersons As List(Of OutreachOrganizationContactPerson), PhysicalAddress As Address, HoursOfOperations As List(Of OutreachOrganizationHoursOfOperation)) As OutreachOrganizationSite
            ' The arguments replace the site's properties before the save so the service reads
            ' them from Me; the lists are shared by reference, so later changes by the caller show
            ' on the site.
            OutreachOrganizationContactPersons = ContactPersons
            ' Me is needed because the parameter has the same name; without it the parameter would
            ' be assigned to itself and the site would keep its old address.
            Me.PhysicalAddress = PhysicalAddress
            OutreachOrganizationHoursOfOperations = HoursOfOperations
            ' The stored site comes back from the service and Me.ID is not assigned here, so
            ' callers read a new site's ID from the returned object.
            Return DataServicesFactory.GetCommonDataService().SaveOutreachOrganizationSite(Me)
        End Function
    End Class
End Namespace
