' Sends a templated communication to either a family or a staff user, by email, by printing, or
' both. A constructor loads the templates for a type and selects the template when there is
' exactly one. Assigning the Family or WICStaffMember property then copies that contact's address
' and email into the popup and builds the placeholder dictionary, which also takes in the caller's
' custom entries. Email is offered only when the template allows it and an address exists, and
' this is recomputed whenever either flag changes. The send command validates, emails and/or
' prints through the document generation service, then either closes with OKButtonPressed or
' switches to a print verification view where OK or Reprint follow.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework.Network
Imports Tormevo.Logging

Public Class CommunicationPopup
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private m_SelectedTemplateName As String
    Private m_Templates As List(Of VendorCommunicationTemplate)
    Private m_DoPrint As Boolean
    Private m_DoEmail As Boolean
    Private m_EmailAvailable As Boolean
    Private m_WICStaffMember As AppUser
    Private m_Family As Family
    Private m_TemplateType As Model.Lookup.VendorCommunicationTemplateType
    Private m_SelectedTemplate As VendorCommunicationTemplate
    Private m_TemplateEmailOK As Boolean
    Private m_EmailOK As Boolean
    Private m_EmailAddress As String
    Private m_Address As Address
    Private m_CommunicationPreference As String
    Private m_ParentEmailAddress As String
    Private m_ParentAddress As Address
    ''' <summary>
    ''' Rebuilt from scratch by each PrepDataDictionary call and handed unchanged to every payload
    ''' this popup sends.
    ''' </summary>
    Private m_DataDictionary As Dictionary(Of String, String)
    Private m_SelectedSentByLevel As SentByLevel
    Private m_MessageSubject As String
    Private m_ParentDataDictionary As Dictionary(Of String, String)
    ''' <summary>
    ''' Caller-supplied placeholder values, appended to the standard entries each time the data
    ''' dictionary is rebuilt.
    ''' </summary>
    Private m_CustomDataDictionary As Dictionary(Of String, String)
    ''' <summary>
    ''' These two flags start as print form shown and verification hidden; OnSend swaps them after a
    ''' print so the view can move to the verification step.
    ''' </summary>
    Private m_ShowPrint As Boolean = True
    Private m_ShowPrintVerification As Boolean = False
    Private m_SentByLevels As List(Of SentByLevel)

    Public Property ShowPrint() As Boolean
        Get
            Return m_ShowPrint
        End Get
        Set(ByVal value As Boolean)
            m_ShowPrint = value
            RaisePropertyChanged("ShowPrint")
        End Set
    End Property

    Public Property ShowPrintVerification() As Boolean
        Get
            Return m_ShowPrintVerification
        End Get
        Set(ByVal value As Boolean)
            m_ShowPrintVerification = value
            RaisePropertyChanged("ShowPrintVerification")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ' The list of templates based on the Event type sent in
    Public Property Templates() As List(Of VendorCommunicationTemplate)
        Get
            Return m_Templates
        End Get
        Set(ByVal value As List(Of VendorCommunicationTemplate))
            m_Templates = value
        End Set
    End Property
    Public Property SelectedTemplateName() As String
        Get
            Return m_SelectedTemplateName
        End Get
        Set(ByVal value As String)
            m_SelectedTemplateName = value
            ' Resolving the name routes through the SelectedTemplate setter, so TemplateEmailOK
            ' and EmailAvailable are updated as a side effect of picking a name.
            SelectedTemplate = Model.VendorCommunication.GetCommunicationTemplateByName(m_SelectedTemplateName)
            RaisePropertyChanged("SelectedTemplateName")
        End Set
    End Property
    Public Property DoPrint() As Boolean
        Get
            Return m_DoPrint
        End Get
        Set(ByVal value As Boolean)
            m_DoPrint = value
            RaisePropertyChanged("DoPrint")
        End Set
    End Property
    Public Property DoEmail() As Boolean
        Get
            Return m_DoEmail
        End Get
        Set(ByVal value As Boolean)
            m_DoEmail = value
            RaisePropertyChanged("DoEmail")
        End Set
    End Property
    Public Property EmailAvailable() As Boolean
        Get
            Return m_EmailAvailable
        End Get
        Set(ByVal value As Boolean)
            m_EmailAvailable = value
            RaisePropertyChanged("EmailAvailable")
        End Set
    End Property

    Public Property WICStaffMember() As AppUser
        Get
            Return m_WICStaffMember
        End Get
        Set(ByVal value As AppUser)
            m_WICStaffMember = value
            ' CheckContactInfo replaces the address, email, EmailOK and data dictionary. Because
            ' the dictionary merges CustomDataDictionary, that dictionary has to be assigned
            ' before this property for its entries to be included.
            CheckContactInfo(m_WICStaffMember)
            RaisePropertyChanged("WICStaffMember")
        End Set
    End Property
    Public Property Family() As Family
        Get
            Return m_Family
        End Get
        Set(ByVal value As Family)
            m_Family = value
            ' Same rebuild as for a staff user, but here the address comes from the family's
            ' physical or mailing address.
            CheckContactInfo(m_Family)
            RaisePropertyChanged("Family")
        End Set
    End Property
    Public Property TemplateType() As Model.Lookup.VendorCommunicationTemplateType
        Get
            Return m_TemplateType
        End Get
        Set(ByVal value As Model.Lookup.VendorCommunicationTemplateType)
            m_TemplateType = value
            RaisePropertyChanged("TemplateType")
        End Set
    End Property
    Public Property SelectedTemplate() As VendorCommunicationTemplate
        Get
            Return m_SelectedTemplate
        End Get
        Set(ByVal value As VendorCommunicationTemplate)
            m_SelectedTemplate = value
            ' A print-only template turns email off: PrintOnly True gives TemplateEmailOK False,
            ' which forces EmailAvailable to False whatever address the contact has.
            TemplateEmailOK = Not m_SelectedTemplate.PrintOnly.Value
            RaisePropertyChanged("SelectedTemplate")
        End Set
    End Property
    Public Property TemplateEmailOK() As Boolean
        Get
            Return m_TemplateEmailOK
        End Get
        Set(ByVal value As Boolean)
            m_TemplateEmailOK = value
            ' Keeps EmailAvailable in step with this flag; the constructors set it before a
            ' contact is assigned, and the later contact assignment recomputes it with the real
            ' EmailOK.
            CheckEmailOK()
            RaisePropertyChanged("TemplateEmailOK")
        End Set
    End Property
    Public Property EmailOK() As Boolean
        Get
            Return m_EmailOK
        End Get
        Set(ByVal value As Boolean)
            m_EmailOK = value
            CheckEmailOK()
            RaisePropertyChanged("EmailOK")
        End Set
    End Property
    Public Property EmailAddress() As String
        Get
            Return m_EmailAddress
        End Get
        Set(ByVal value As String)
            m_EmailAddress = value
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property
    Public Property Address() As Address
        Get
            Return m_Address
        End Get
        Set(ByVal value As Address)
            m_Address = value
            RaisePropertyChanged("Address")
        End Set
    End Property
    Public Property ParentEmailAddress() As String
        Get
            Return m_ParentEmailAddress
        End Get
        Set(ByVal value As String)
            m_ParentEmailAddress = value
            RaisePropertyChanged("ParentEmailAddress")
        End Set
    End Property
    Public Property ParentAddress() As Address
        Get
            Return m_ParentAddress
        End Get
        Set(ByVal value As Address)
            m_ParentAddress = value
            RaisePropertyChanged("ParentAddress")
        End Set
    End Property
    Public Property DataDictionary As Dictionary(Of String, String)
        Get
            Return m_DataDictionary
        End Get
        Set(value As Dictionary(Of String, String))
            m_DataDictionary = value
            RaisePropertyChanged("DataDictionary")
        End Set
    End Property
    Public Property CustomDataDictionary As Dictionary(Of String, String)
        Get
            Return m_CustomDataDictionary
        End Get
        Set(value As Dictionary(Of String, String))
            m_CustomDataDictionary = value
            RaisePropertyChanged("CustomDataDictionary")
        End Set
    End Property

    Public Property SentByLevels() As List(Of SentByLevel)
        Get
            If m_SentByLevels Is Nothing Then
                ' The first read fills the list from the helper, and later reads reuse that same
                ' list.
                m_SentByLevels = CommunicationHelper.GetSentByEmailLevelsNoStateAgencyDefault()
            End If
            Return m_SentByLevels
        End Get
        Set(ByVal value As List(Of SentByLevel))
            m_SentByLevels = value
        End Set
    End Property
    Public Property SelectedSentByLevel() As SentByLevel
        Get
            If m_SelectedSentByLevel Is Nothing Then
                If SentByLevels IsNot Nothing AndAlso
                   SystemConfiguration.Current.DefaultSenderEmailAddress IsNot Nothing Then
                    ' Defaults the sender to the level whose Name equals the configured default
                    ' sender. If nothing matches, the field stays Nothing and the lookup is tried
                    ' again on the next read.
                    m_SelectedSentByLevel = (From _item In SentByLevels
                                              Where _item.Name = SystemConfiguration.Current.DefaultSenderEmailAddress
                                              Select _item).FirstOrDefault()
                End If
            End If
            Return m_SelectedSentByLevel
        End Get
        Set(ByVal value As SentByLevel)
            m_SelectedSentByLevel = value
            RaisePropertyChanged("SelectedSentByLevel")
        End Set
    End Property
    Public Property MessageSubject As String
        Get
            Return m_MessageSubject
        End Get
        Set(value As String)
            m_MessageSubject = value
            RaisePropertyChanged("MessageSubject")
        End Set
    End Property
    Public Property ParentDataDictionary As Dictionary(Of String, String)
        Get
            Return m_ParentDataDictionary
        End Get
        Set(value As Dictionary(Of String, String))
            m_ParentDataDictionary = value
            RaisePropertyChanged("ParentDataDictionary")
        End Set
    End Property

#Region "Events"
    Public Event OKButtonPressed()
    Public Event CancelButtonPressed()
#End Region

#Region "Constructors"

    Public Sub New(ByVal Staff As AppUser,
                   ByVal TemplateType As CommunicationTemplateType,
                   ByVal CustomDataDictionary As Dictionary(Of String, String))
        Templates = Model.VendorCommunication.GetCommunicationTemplatesByType(TemplateType)
        ' This runs before the single-template selection, so that selection's PrintOnly
        ' decides TemplateEmailOK.
        TemplateEmailOK = True
        If Templates.Count = 1 Then
            SelectedTemplate = Templates(0)
        End If
        ' Must come before the contact assignment below, since that assignment builds the data
        ' dictionary and merges these custom entries into it.
        Me.CustomDataDictionary = CustomDataDictionary
        WICStaffMember = Staff

    End Sub

    Public Sub New(ByVal Family As Family,
                   ByVal TemplateType As CommunicationTemplateType,
                   ByVal CustomDataDictionary As Dictionary(Of String, String))
        Templates = Model.VendorCommunication.GetCommunicationTemplatesByType(TemplateType)
        TemplateEmailOK = True
        If Templates.Count = 1 Then
            SelectedTemplate = Templates(0)
        End If
        Me.CustomDataDictionary = CustomDataDictionary
        ' Assigning Family runs CheckContactInfo(Family), which fills the address, email and
        ' family placeholders.
        Me.Family = Family
    End Sub


#End Region

#Region "Commands"

    Public ReadOnly Property SendCommand() As ICommand
        Get
            ' Each read builds a fresh RelayCommand bound to OnSend; the other command properties
            ' below work the same way for their handlers.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnSend))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property
    Public ReadOnly Property OK() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnOK))
        End Get
    End Property
    Public ReadOnly Property Reprint() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnReprint))
        End Get
    End Property
#End Region

#Region "Private Methods"
    Private Sub CheckEmailOK()
        ' For example, a non-print-only template (True) and a contact with an email (True) give
        ' True; a print-only template gives False even when an email exists.
        EmailAvailable = TemplateEmailOK And EmailOK
    End Sub
    Private Sub CheckContactInfo(ByVal Family As Family)

        With Family
            ' A new Address and State are created on each call so a previous contact's values
            ' cannot linger, and so the State ID and Name copies below have an object to write to.
            m_Address = New Address
            m_Address.State = New Model.Lookup.State
            If Family.PhysicalAddress IsNot Nothing Then
                m_Address.StreetAddress1 = .PhysicalAddress.StreetAddress1
                m_Address.StreetAddress2 = .PhysicalAddress.StreetAddress2
                m_Address.City = .PhysicalAddress.City
                m_Address.State.ID = .PhysicalAddress.State.ID
                m_Address.State.Name = .PhysicalAddress.State.Name
                m_Address.ZipCode = .PhysicalAddress.ZipCode
            End If
            ' The mailing address is copied after the physical one, so when both exist the mailing
            ' values win. When only the physical address exists it is kept, and with neither the
            ' fields stay empty.
            If Family.MailingAddress IsNot Nothing Then
                m_Address.StreetAddress1 = .MailingAddress.StreetAddress1
                m_Address.StreetAddress2 = .MailingAddress.StreetAddress2
                m_Address.City = .MailingAddress.City
                m_Address.State.ID = .MailingAddress.State.ID
                m_Address.State.Name = .MailingAddress.State.Name
                m_Address.ZipCode = .MailingAddress.ZipCode
            End If

            EmailAddress = Family.EmailAddress
            ' Only Nothing counts as missing; an empty string still sets EmailOK to True.
            EmailOK = (EmailAddress IsNot Nothing)


            ' This runs last because PrepDataDictionary(Family) reads the Address property that
            ' the steps above have just filled.
            PrepDataDictionary(Family)

        End With
    End Sub
    Private Sub CheckContactInfo(ByVal AppUser As AppUser)
        With AppUser
            ' Staff recipients get an empty address; only their email and name are used further
            ' on.
            m_Address = New Address
            m_Address.State = New Model.Lookup.State

            EmailAddress = AppUser.Person.EmailAddress
            EmailOK = (EmailAddress IsNot Nothing)

            PrepDataDictionary(AppUser)
        End With
    End Sub
    Private Function ValidateCheck() As Boolean
        If SelectedTemplate Is Nothing Then
            ' Each failed check adds an error for that property and raises its change
            ' notification, so the view can show the error beside the field.
            AddValidationError("SelectedTemplate", StringTable.Vendor.Communication.SelectedTemplate, MessageType.Erratum)
            RaisePropertyChanged("SelectedTemplate")
        End If
        If String.IsNullOrEmpty(MessageSubject) Then
            AddValidationError("MessageSubject", StringTable.Vendor.Communication.MessageSubject, MessageType.Erratum)
            RaisePropertyChanged("MessageSubject")
        End If

        If Not DoEmail And Not DoPrint Then
            AddValidationError("DoPrint", StringTable.Vendor.Communication.NoContactMethodSelected, MessageType.Erratum)
            RaisePropertyChanged("DoPrint")
        End If

        ' OnSend clears all errors before calling this, so the count reflects only the three
        ' checks above.
        If ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub PrepDataDictionary(ByVal Info As Family)

        Dim Name As String = Nothing
        m_DataDictionary = New Dictionary(Of String, String)

        With Info


            ' The date is formatted with the current culture's short date pattern.
            m_DataDictionary.Add("Date", Today.ToShortDateString())

            ' Family and Attn both come from the first parent/guardian: the last name and the full
            ' name.
            m_DataDictionary.Add("Family", .ParentGuardian1.LastName)
            Name = .ParentGuardian1.FullName

            m_DataDictionary.Add("Attn", Name)

            ' These values come from the Address property that CheckContactInfo filled: the
            ' mailing address if one exists, otherwise the physical one, otherwise empty strings.
            m_DataDictionary.Add("Address1", Address.StreetAddress1)
            m_DataDictionary.Add("Address2", Address.StreetAddress2)
            m_DataDictionary.Add("City", Address.City)
            m_DataDictionary.Add("State", Address.State.Name)
            m_DataDictionary.Add("ZipCode", Address.ZipCode)

        End With

        If CustomDataDictionary IsNot Nothing Then
            For Each item As KeyValuePair(Of String, String) In CustomDataDictionary
                ' Dictionary.Add throws on a duplicate key, so custom keys must not reuse Date,
                ' Family, Attn, Address1, Address2, City, State or ZipCode here.
                m_DataDictionary.Add(item.Key, item.Value)
            Next
        End If

    End Sub
    Private Sub PrepDataDictionary(ByVal Info As AppUser)

        Dim Name As String = Nothing
        m_DataDictionary = New Dictionary(Of String, String)

        With Info


            m_DataDictionary.Add("Date", Today.ToShortDateString())

            ' Staff placeholders are only Date, WICStaff and Attn, with the person's full name
            ' under both of the last two.
            m_DataDictionary.Add("WICStaff", .Person.FullName)
            Name = .Person.FullName

            m_DataDictionary.Add("Attn", Name)


        End With

        If CustomDataDictionary IsNot Nothing Then
            For Each item As KeyValuePair(Of String, String) In CustomDataDictionary
                ' As with the family version, a custom key equal to Date, WICStaff or Attn makes
                ' Add throw.
                m_DataDictionary.Add(item.Key, item.Value)
            Next
        End If

    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)

        ' Hides the popup first, then tells the owner the user cancelled.
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub
    Private Sub OnSend(ByVal NavigateTo As Object)

        ' Clears errors from earlier attempts so they cannot make ValidateCheck fail again.
        ClearAllValidationErrors()

        If ValidateCheck() Then

            ' Email is sent before printing, and both run in one send when both boxes are checked.
            If DoEmail Then PrepAndSendEmail()
            If DoPrint Then PrepAndSendPrintMail()

            ' After a print, the popup stays open and switches to the verification view so the
            ' user can confirm the output or reprint; OnOK closes it later.
            If DoPrint Then
                ShowPrint = False
                ShowPrintVerification = True
            Else
                ShowPopup = False
                RaiseEvent OKButtonPressed()
            End If
        Else
            ' With validation failures nothing is sent and the popup stays open, showing the error
            ' summary.
            IsValidationErrorSummaryVisible = True
        End If

    End Sub
    Private Sub OnOK(ByVal param As Object)
        ShowPopup = False
        RaiseEvent OKButtonPressed()
    End Sub
    ''' <summary>
    ''' Regenerates and prints again with the current template, subject and dictionary. It does
    ''' nothing if DoPrint has been unchecked since the send.
    ''' </summary>
    Private Sub OnReprint(ByVal param As Object)
        If DoPrint Then
            PrepAndSendPrintMail()
        End If
    End Sub
    Private Sub PrepAndSendEmail()
        Dim PayloadList As New List(Of CommunicationPayload)
        Dim Payload As CommunicationPayload

        ' At most one payload is built; without an email address the list stays empty and the
        ' error branch below runs.
        If EmailAddress IsNot Nothing Then
            Payload = New CommunicationPayload
            ' A family takes precedence and supplies both its ID and WIC id. Otherwise the staff
            ' user's ID is used, so one of the two must have been assigned.
            If Family IsNot Nothing Then
                Payload.FamilyID = Family.ID
                Payload.WicID = Family.WicId
            Else
                Payload.AppUserID = WICStaffMember.ID
            End If
            Payload.DeliveryType = CommunicationDeliveryType.EMail
            Payload.Address = EmailAddress
            Payload.DataDictionary = DataDictionary
            PayloadList.Add(Payload)
        End If

        If PayloadList.Count > 0 Then
            For Each Payload In PayloadList
                ' The sender address comes from SelectedSentByLevel, which is lazily defaulted
                ' from the configured default sender.
                EmailCommunication(SelectedTemplate, Payload, MessageSubject, Payload.Address, SelectedSentByLevel.EmailAddress, True)
            Next
        Else
            ' This error is added after ValidateCheck has passed, so OnSend still goes on to print
            ' or to close the popup.
            AddValidationError("DoEmail", "No email is available for this contact", MessageType.Erratum)
            RaisePropertyChanged("DoEmail")
        End If
    End Sub

    Private Sub PrepAndSendPrintMail()
        Dim PayloadList As New List(Of CommunicationPayload)
        Dim Payload As CommunicationPayload
        Payload = New CommunicationPayload
        If Family IsNot Nothing Then
            Payload.FamilyID = Family.ID
            Payload.WicID = Family.WicId
            ' The print payload carries a display name: the first parent/guardian's full name for
            ' a family, or the person's full name for a staff user.
            Payload.Name = Family.ParentGuardian1.FullName
        Else
            Payload.AppUserID = WICStaffMember.ID
            Payload.Name = WICStaffMember.Person.FullName
        End If
        Payload.DeliveryType = CommunicationDeliveryType.Print
        Payload.DataDictionary = DataDictionary
        PayloadList.Add(Payload)
        If PayloadList.Count > 0 Then
            For Each Payload In PayloadList
                PrintCommunication(SelectedTemplate, Payload, MessageSubject, True)
            Next
        Else
            AddValidationError("DoPrint", "No print contacts are available for this contact", MessageType.Erratum)
            RaisePropertyChanged("DoPrint")
        End If
    End Sub
    ''' <summary>
    ''' Fills the Word template at Template.Location with the payload's dictionary as a PDF, saves
    ''' it to a local file and sends it to the printer. Any exception along the way returns False;
    ''' otherwise it returns True.
    ''' </summary>
    Private Function PrintCommunication(ByVal Template As VendorCommunicationTemplate, ByVal Payload As CommunicationPayload, ByVal Subject As String, ByVal LogCommunication As Boolean) As Boolean
        Dim _dataService As IDocumentGenerationDataService = DataServicesFactory.GetDocumentGenerationDataService()
        Dim pdfBytes As Byte()

        Try
            pdfBytes = _dataService.GeneratePDFFromWord(Template.Location, Payload.DataDictionary)
            Dim FS As New Framework.FileStorage
            ' The bytes are written to an isolated storage file with a .pdf extension, and the
            ' returned file name is what the printer helper receives.
            Dim FileName As String = FS.ImportBytesToIsolatedStorageFile(pdfBytes, ".pdf")
            RawPrinterHelper.PrintFile(FileName, Nothing)
            If LogCommunication AndAlso Family IsNot Nothing Then

            ElseIf LogCommunication Then

            End If

        Catch ex As Exception

            Return False

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Renders the template as text with the payload's dictionary, uses that as the message body,
    ''' and sends it through Clinic.SendMail.
    ''' </summary>
    Public Function EmailCommunication(ByVal Template As VendorCommunicationTemplate, ByVal Payload As CommunicationPayload, ByVal Subject As String, ByVal ToAddress As String, ByVal FromAddress As String, ByVal LogCommunication As Boolean) As Boolean
        Dim _dataService As IDocumentGenerationDataService = DataServicesFactory.GetDocumentGenerationDataService()

        Dim html64String As String
        Dim message As MailMessage

        Try
            html64String = _dataService.GenerateTextFromWord(Template.Location, Payload.DataDictionary)

            ' The recipient is taken from Payload.Address. A missing or malformed address makes
            ' the MailMessage constructor throw, which the catch turns into a False result.
            message = New MailMessage(FromAddress, Payload.Address)
            message.Body = html64String
            message.Subject = Subject

            ' The MailMessage is wrapped in a SerializeableMailMessage before being handed to
            ' Clinic.SendMail.
            Dim serializeableMailMessage As New SerializeableMailMessage(message)

            Dim Result As Boolean = Tormevo.Model.Clinic.SendMail(serializeableMailMessage)

            If LogCommunication AndAlso Family IsNot Nothing Then

            ElseIf LogCommunication Then

            End If

        Catch ex As Exception

            Return False

        End Try

        ' True here means only that no exception was thrown while building and handing off the
        ' message.
        Return True

    End Function

#End Region

End Class

''' <summary>
''' Carries one recipient's data into the send methods: FamilyID and WicID for a family or AppUserID
''' for a staff user, with the unused side left at 0 or Nothing. Only Print raises a change
''' notification.
''' </summary>
Public Class CommunicationPayload
    Inherits ViewModelBase

    Private m_AppUserID As Integer
    Private m_FamilyID As Integer
    Private m_VendorID As Integer
    Private m_DeliveryType As CommunicationDeliveryType
    Private m_WicID As String
    Private m_Name As String
    Private m_Address As String
    Private m_DataDictionary As Dictionary(Of String, String)
    Private m_Print As Boolean

    Public Property AppUserID() As Integer
        Get
            Return m_AppUserID
        End Get
        Set(ByVal value As Integer)
            m_AppUserID = value
        End Set
    End Property
    Public Property FamilyID() As Integer
        Get
            Return m_FamilyID
        End Get
        Set(ByVal value As Integer)
            m_FamilyID = value
        End Set
    End Property
    Public Property VendorID() As Integer
        Get
            Return m_VendorID
        End Get
        Set(ByVal value As Integer)
            m_VendorID = value
        End Set
    End Property
    Public Property DeliveryType() As CommunicationDeliveryType
        Get
            Return m_DeliveryType
        End Get
        Set(ByVal value As CommunicationDeliveryType)
            m_DeliveryType = value
        End Set
    End Property
    Public Property WicID() As String
        Get
            Return m_WicID
        End Get
        Set(ByVal value As String)
            m_WicID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return m_Address
        End Get
        Set(ByVal value As String)
            m_Address = value
        End Set
    End Property

    Public Property DataDictionary() As Dictionary(Of String, String)
        Get
            Return m_DataDictionary
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            m_DataDictionary = value
        End Set
    End Property

    Public Property Print() As Boolean
        Get
            Return m_Print
        End Get
        Set(ByVal value As Boolean)
            m_Print = value
            RaisePropertyChanged("Print")
        End Set
    End Property

End Class
