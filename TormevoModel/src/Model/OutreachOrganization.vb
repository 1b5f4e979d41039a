Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganization
        Inherits ModelBase

        Public Property IsMailAddressDifferent As Boolean
        Public Property TelephoneNumber As Phone
        Public Property FaxNumber As Phone
        Public Property CurrentPhysicalAddress As Address
        Public Property Name As String
        Public Property OutreachOrganizationType As Lookup.OutreachOrganizationType
        Public Property WebsiteURL As String
        Public Property EmailAddress As String
        Public Property lkOutreachOrganizationTypeID As Integer
        Public Property MailAddress As Address
        Public Property OutreachOrganizationSites As List(Of OutreachOrganizationSite)
        Public Property OutreachOrganizationContactPersons As List(Of OutreachOrganizationContactPerson)
        Public Property OutreachOrganizationHoursOfOperations As List(Of OutreachOrganizationHoursOfOperation)
        Public Property Comments As String
        Public Property MailingAddressID As Integer
        Public Shared Function GetOutreachOrganizationByID(OutreachOrganizationID As Integer) As OutreachOrganization
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationByID(OutreachOrganizationID)
        End Function

        Public Shared Function GetOutreachOrganizationTypes() As List(Of Lookup.OutreachOrganizationType)
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationTypes()
        End Function

        Public Shared Function SearchOutreachOrganization(OutreachOrganizationID As Integer?, NullableOutreachOrganizationTypeID As Integer?, Name As String, ID As Integer, AgencyItem As List(Of Integer), ClinicItem As List(Of Integer)) As List(Of OutreachOrganizationSearchResults)
            Return DataServicesFactory.GetCommonDataService().SearchOutreachOrganization(OutreachOrganizationID, NullableOutreachOrganizationTypeID, Name, ID, AgencyItem, ClinicItem)
        End Function

        ''' <summary>The other organizations whose physical address has the same street, city and zip code.</summary>
        Public Function FindDuplicateOutreachs(PhysicalAddress As Address) As List(Of OutreachOrganization)
            Return DataServicesFactory.GetCommonDataService().FindOutreachOrganizationsAtAddress(PhysicalAddress, ID)
        End Function

        ''' <summary>True when another organization already has this name (case ignored).</summary>
        Public Function DuplicateCheck(Name As String) As Boolean
            Return DataServicesFactory.GetCommonDataService().OutreachOrganizationNameExists(Name, ID)
        End Function

        ''' <summary>
        ''' Writes the organization with its contacts, physical address, hours and the local agencies and
        ''' clinics it serves; returns the stored organization, which holds the ID a new one was given.
        ''' </summary>
        Public Function InsertOrUpdateOutreachOrganization(ContactPersons As List(Of OutreachOrganizationContactPerson), PhysicalAddress As Address, HoursOfOperations As List(Of OutreachOrganizationHoursOfOperation), OutreachToLocalAgencies As List(Of OutreachOrganizationToClinic), OutreachToClinics As List(Of OutreachOrganizationToClinic)) As OutreachOrganization
            OutreachOrganizationContactPersons = ContactPersons
            CurrentPhysicalAddress = PhysicalAddress
            OutreachOrganizationHoursOfOperations = HoursOfOperations
            Return DataServicesFactory.GetCommonDataService().SaveOutreachOrganization(Me, OutreachToLocalAgencies.Concat(OutreachToClinics).ToList())
        End Function

        ''' <summary>Deletes the contact at once and drops it from this organization's contacts.</summary>
        Public Sub DeleteOutreachOrganizationContactPerson(ContactPerson As OutreachOrganizationContactPerson)
            DataServicesFactory.GetCommonDataService().DeleteOutreachOrganizationContactPerson(ID, ContactPerson.ID)
            OutreachOrganizationContactPersons?.RemoveAll(Function(c) c.ID = ContactPerson.ID)
        End Sub
    End Class
End Namespace
