Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Communication record, as the view models read it.
    ''' </summary>
    Public Class VendorCommunication
        Inherits ModelBase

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


        ''' <summary>The vendor the communication was sent to.</summary>
        Public Property VendorID As Integer
        ''' <summary>The template the communication was made from.</summary>
        Public Property VendorCommunicationTemplateID As Integer?
        Public Property Subject As String
        ''' <summary>The e-mail address (or, printed, the recipient's name) it went to.</summary>
        Public Property Address As String
        Public Property SentDate As Date
        ''' <summary>The text of an e-mailed communication (DeliveryTypeID 1), as sent.</summary>
        Public Property ArchiveText As String
        ''' <summary>The PDF of a printed communication (DeliveryTypeID 2), as printed.</summary>
        Public Property ArchivePDF As Byte()

        ''' <summary>DeliveryTypeID of an e-mailed communication (its archive is text).</summary>
        Public Const EmailDeliveryTypeID As Integer = 1
        ''' <summary>DeliveryTypeID of a printed communication (its archive is a PDF).</summary>
        Public Const PrintDeliveryTypeID As Integer = 2

        ''' <summary>The communication of that ID; Nothing when there is none.</summary>
        Public Shared Function GetVendorCommunication(ID As Integer) As VendorCommunication
            Return DataServicesFactory.GetVendorDataservice().GetVendorCommunication(ID)
        End Function

        ''' <summary>The text an e-mailed communication was sent with; Nothing when it has none.</summary>
        Public Shared Function GetArchiveTextFile(ID As Integer) As String
            Dim _Communication = GetVendorCommunication(ID)
            Return If(_Communication Is Nothing, Nothing, _Communication.ArchiveText)
        End Function

        ''' <summary>The PDF a printed communication was printed from; Nothing when it has none.</summary>
        Public Shared Function GetArchivePDFFile(ID As Integer) As Byte()
            Dim _Communication = GetVendorCommunication(ID)
            Return If(_Communication Is Nothing, Nothing, _Communication.ArchivePDF)
        End Function

        ''' <summary>Stores the communication's Status.</summary>
        Public Sub UpdateStatus()
            DataServicesFactory.GetVendorDataservice().UpdateVendorCommunicationStatus(ID, Status)
        End Sub

        ''' <summary>The vendor's contact e-mail address; Nothing when the vendor has none.</summary>
        Public Shared Function GetVendorEmailAddressByID(VendorID As Integer) As String
            Dim _Vendor = Vendor.GetVendor(VendorID)
            Return If(_Vendor Is Nothing, Nothing, _Vendor.ContactEmailAddress)
        End Function

        ''' <summary>The template at that location filled with the values, as a PDF.</summary>
        Public Shared Function GetPDFFromDocumentGenerationDataService(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As Byte()
            Return DataServicesFactory.GetDocumentGenerationDataService().GeneratePDFFromWord(TemplateLocation, DataDictionary)
        End Function

        ''' <summary>
        ''' E-mails the template filled with the payload's values (and its attachments) to that address;
        ''' with Archive, the text sent is kept as the vendor's communication. True once sent.
        ''' </summary>
        Public Shared Function EmailVendorCommunication(Template As VendorCommunicationTemplate, Payload As IVendorCommunicationPayload, Subject As String, Address As String, FromEmailAddress As String, Archive As Boolean) As Boolean
            Dim _Text = DataServicesFactory.GetDocumentGenerationDataService().GenerateTextFromWord(Template.Location, If(Payload.DataDictionary, New Dictionary(Of String, String)))
            Dim _Sent As Boolean
            Using _Mail As New Net.Mail.MailMessage(FromEmailAddress, Address, Subject, _Text)
                For Each _Attachment In If(Payload.Attachments, New Dictionary(Of String, Byte()))
                    _Mail.Attachments.Add(New Net.Mail.Attachment(New IO.MemoryStream(_Attachment.Value), _Attachment.Key))
                Next
                _Sent = Clinic.SendMail(New Tormevo.Framework.Network.SerializeableMailMessage(_Mail))
            End Using
            If _Sent AndAlso Archive Then
                Save(New VendorCommunication With {.VendorID = Payload.VendorID, .VendorCommunicationTemplateID = Template.ID, .DeliveryTypeID = EmailDeliveryTypeID,
                                                   .Subject = Subject, .Address = Address, .ArchiveText = _Text})
            End If
            Return _Sent
        End Function

        ''' <summary>
        ''' Makes the PDF of the template filled with the payload's values, to be printed; with Archive,
        ''' the PDF is kept as the vendor's communication. True once made.
        ''' </summary>
        Public Shared Function PrintVendorCommunication(Template As VendorCommunicationTemplate, Payload As IVendorCommunicationPayload, Subject As String, Archive As Boolean) As Boolean
            Dim _PDF = GetPDFFromDocumentGenerationDataService(Template.Location, If(Payload.DataDictionary, New Dictionary(Of String, String)))
            If _PDF Is Nothing OrElse _PDF.Length = 0 Then Return False
            If Archive Then
                Save(New VendorCommunication With {.VendorID = Payload.VendorID, .VendorCommunicationTemplateID = Template.ID, .DeliveryTypeID = PrintDeliveryTypeID,
                                                   .Subject = Subject, .Address = Payload.Name, .ArchivePDF = _PDF})
            End If
            Return True
        End Function

        ''' <summary>Stores a communication sent now (status None); returns its ID.</summary>
        Private Shared Function Save(Communication As VendorCommunication) As Integer
            Communication.SentDate = Date.Now
            Communication.Status = Framework.ExtensionMethods.StringValue(VendorCommunicationStatus.None)
            Communication.ID = DataServicesFactory.GetVendorDataservice().SaveVendorCommunication(Communication)
            Return Communication.ID
        End Function
    End Class
End Namespace
