Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Communication record, as the view models read it.
    ''' </summary>
    Public Class VendorCommunication
        Public Property Status As String
        Public Property DeliveryTypeID As Integer

        ''' <summary>The vendor communication templates of that template type (see CommunicationTemplateType).</summary>
        Public Shared Function GetCommunicationTemplatesByType(TemplateTypeID As Integer) As List(Of VendorCommunicationTemplate)
            Return DataServicesFactory.GetVendorDataservice().GetVendorCommunicationTemplates().Where(Function(t) t.ctVendorCommunicationTemplateTypeID = TemplateTypeID).ToList()
        End Function

        ''' <summary>The template of that name; Nothing when there is none.</summary>
        Public Shared Function GetCommunicationTemplateByName(Name As String) As VendorCommunicationTemplate
            Return DataServicesFactory.GetVendorDataservice().GetVendorCommunicationTemplates().FirstOrDefault(Function(t) t.Name = Name)
        End Function

        ''' <summary>
        ''' Saves the template (new when its ID is 0) and returns its ID; the service stamps it as
        ''' last modified now.
        ''' </summary>
        Public Shared Function AddOrUpdateVendorCommunicationTemplate(Template As VendorCommunicationTemplate) As Integer
            If Template.ID = 0 Then Template.CreatedByAppUserID = AppUser.LoggedInUserID
            Template.LastModifiedByAppUserID = AppUser.LoggedInUserID
            Template.ID = DataServicesFactory.GetVendorDataservice().AddOrUpdateVendorCommunicationTemplate(Template)
            Return Template.ID
        End Function

    End Class
End Namespace
