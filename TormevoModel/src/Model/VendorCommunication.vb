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
    End Class
End Namespace
