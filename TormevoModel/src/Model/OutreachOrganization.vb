Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganization
        Inherits ModelBase

        Public Property IsMailAddressDifferent As Boolean
        Public Property TelephoneNumber As String
        Public Property FaxNumber As Integer?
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
        Public Property Comments As List(Of Comment)
        Public Property MailingAddressID As Integer
        Public Shared Function GetOutreachOrganizationByID(OutreachOrganizationID As Integer) As OutreachOrganization
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationByID(OutreachOrganizationID)
        End Function

        Public Shared Function GetOutreachOrganizationTypes() As List(Of OutreachOrganization)
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationTypes()
        End Function

        Public Shared Function SearchOutreachOrganization(OutreachOrganizationID As Integer, NullableOutreachOrganizationTypeID As Integer, Name As Object, ID As Integer, AgencyItem As Object, ClinicItem As Object) As Object
            Return DataServicesFactory.GetCommonDataService().SearchOutreachOrganization(OutreachOrganizationID, NullableOutreachOrganizationTypeID, Name, ID, AgencyItem, ClinicItem)
        End Function
    End Class
End Namespace
