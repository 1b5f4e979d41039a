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
        Public Property MailingAddressID As Integer
        Public Property TelephoneNumberID As Integer
        Public Property TelephoneNumber As String
        Public Property FaxNumberID As Integer
        Public Property FaxNumber As Integer
        Public Shared Function GetOutreachOrganizationSiteByID(ID As Integer) As OutreachOrganizationSite
            Return DataServicesFactory.GetCommonDataService().GetOutreachOrganizationSiteByID(ID)
        End Function
    End Class
End Namespace
