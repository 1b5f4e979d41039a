' Backs a popup that sends one templated communication to a vendor and, when the parent's
' preference calls for it, to the vendor's parent, by email, printed mail or both. The constructor
' fills the vendor placeholder dictionary, copies it for the parent, loads the templates for the
' type and reads addresses and email, from which CheckEmailAddress decides whether email is
' offered. Sending validates input, asks for confirmation for do-not-contact vendors, then builds
' one payload per recipient, each with its own <ADDRESS_BLOCK>. Printing leaves the popup open for
' reprint or OK; otherwise it closes and publishes a completion status. Preview renders a PDF
' through a document service.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Printing
Imports Tormevo.Framework
Imports Tormevo.Logging

Public Class VendorCommunicationIndividualPopup
  Inherits ViewModelBase

#Region "Fields"

  Private m_ShowPopup As Boolean
  Private m_SelectedTemplateName As String
  ''' <summary>
  ''' Templates for the constructor's template type; when the list holds exactly one entry the
  ''' constructor selects it.
  ''' </summary>
  Private m_Templates As List(Of Model.VendorCommunicationTemplate)
  Private m_DoPrint As Boolean
  Private m_DoEmail As Boolean
  Private m_EmailAvailable As Boolean
  Private m_VendorCommunicate As VendorCommunication
  Private m_CommunicationVendor As Tormevo.Model.Vendor
  Private m_TemplateType As Model.Lookup.VendorCommunicationTemplateType
  Private m_SelectedTemplate As Model.VendorCommunicationTemplate
  ''' <summary>
  ''' TemplateEmailOK and VendorEmailOK only meet in CheckEmailOK, while CheckEmailAddress sets
  ''' EmailAvailable directly and can replace their combined result.
  ''' </summary>
  Private m_TemplateEmailOK As Boolean
  Private m_VendorEmailOK As Boolean
  Private m_VendorEmailAddress As String
  Private m_VendorAddress As Tormevo.Model.Address
  ''' <summary>
  ''' Holds "Corporate", "Vendor" or "Both" once CheckVendorContactInfo has run; until then it is
  ''' Nothing, and CheckEmailAddress and the send paths match none of their cases.
  ''' </summary>
  Private m_CommunicationPreference As String
  Private m_ParentEmailAddress As String
  Private m_ParentAddress As Tormevo.Model.Address
  ''' <summary>
  ''' Created up front because the constructor fills it in place through PopulateValues rather than
  ''' assigning a new dictionary.
  ''' </summary>
  Private m_DataDictionary As New Dictionary(Of String, String)
  Private m_SelectedSentByLevel As SentByLevel
  Private m_MessageSubject As String
  Private m_ParentDataDictionary As Dictionary(Of String, String)
  ''' <summary>
  ''' Stays Nothing unless a caller assigns it; only PrepDataDictionary and PrepParentDataDictionary
  ''' read it.
  ''' </summary>
  Private m_CustomDataDictionary As Dictionary(Of String, String)
  ''' <summary>
  ''' Print controls start visible and the verification controls hidden; ProcessSend swaps the two
  ''' after a print.
  ''' </summary>
  Private m_ShowPrint As Boolean = True
  Private m_ShowPrintVerification As Boolean = False
  Private m_SentByLevels As List(Of SentByLevel)

#End Region

#Region "Properties"

  Public Event PopupClosed()

  '   Property Changed Events

  Public Property ShowPrint As Boolean
    Get
      Return m_ShowPrint
    End Get
    Set(ByVal value As Boolean)
      m_ShowPrint = value
      RaisePropertyChanged("ShowPrint")
    End Set
  End Property

  Public Property ShowPrintVerification As Boolean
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
      ' PopupClosed fires on every assignment of False, even when the popup was already closed,
      ' and before the ShowPopup change notification.
      If Not value Then
        RaiseEvent PopupClosed()
      End If
      RaisePropertyChanged("ShowPopup")
    End Set
  End Property

  Public Property Templates As List(Of Model.VendorCommunicationTemplate)
    Get
      Return m_Templates
    End Get
    Set(ByVal value As List(Of Model.VendorCommunicationTemplate))
      ' Assigned without a change notification, so a bound list does not refresh if this is
      ' replaced after binding.
      m_Templates = value
    End Set
  End Property

  Public Property SelectedTemplateName() As String
    Get
      Return m_SelectedTemplateName
    End Get
    Set(ByVal value As String)
      m_SelectedTemplateName = value
      ' Looks up the template by name and routes it through the SelectedTemplate setter, which
      ' reruns CheckEmailAddress and so can switch DoEmail off and DoPrint on.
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

  Public Property VendorCommunicate() As VendorCommunication
    Get
      Return m_VendorCommunicate
    End Get
    Set(ByVal value As VendorCommunication)
      m_VendorCommunicate = value
      RaisePropertyChanged("VendorCommunicate")
    End Set
  End Property

  Public Property CommunicationVendor() As Tormevo.Model.Vendor
    Get
      Return m_CommunicationVendor
    End Get
    Set(ByVal value As Tormevo.Model.Vendor)
      m_CommunicationVendor = value
      ' Rebuilds VendorAddress, the email addresses and the communication preference from the new
      ' vendor before the change notification goes out.
      CheckVendorContactInfo(m_CommunicationVendor)
      RaisePropertyChanged("CommunicationVendor")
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

  Public Property SelectedTemplate() As Model.VendorCommunicationTemplate
    Get
      Return m_SelectedTemplate
    End Get
    Set(ByVal value As Model.VendorCommunicationTemplate)
      m_SelectedTemplate = value
      ' Rechecks email availability; the template itself does not enter that check, only the
      ' stored contact data and preference do.
      CheckEmailAddress()
      RaisePropertyChanged("SelectedTemplate")
    End Set
  End Property

  Public Property TemplateEmailOK() As Boolean
    Get
      Return m_TemplateEmailOK
    End Get
    Set(ByVal value As Boolean)
      m_TemplateEmailOK = value
      ' Recomputes EmailAvailable as TemplateEmailOK And VendorEmailOK, replacing whatever
      ' CheckEmailAddress last set.
      CheckEmailOK()
      RaisePropertyChanged("TemplateEmailOK")
    End Set
  End Property

  Public Property VendorEmailOK() As Boolean
    Get
      Return m_VendorEmailOK
    End Get
    Set(ByVal value As Boolean)
      m_VendorEmailOK = value
      CheckEmailOK()
      RaisePropertyChanged("VendorEmailOK")
    End Set
  End Property

  Public Property VendorEmailAddress() As String
    Get
      Return m_VendorEmailAddress
    End Get
    Set(ByVal value As String)
      m_VendorEmailAddress = value
      RaisePropertyChanged("VendorEmailAddress")
    End Set
  End Property

  Public Property VendorAddress() As Tormevo.Model.Address
    Get
      Return m_VendorAddress
    End Get
    Set(ByVal value As Tormevo.Model.Address)
      m_VendorAddress = value
      RaisePropertyChanged("VendorAddress")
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

  Public Property ParentAddress() As Tormevo.Model.Address
    Get
      Return m_ParentAddress
    End Get
    Set(ByVal value As Tormevo.Model.Address)
      m_ParentAddress = value
      RaisePropertyChanged("ParentAddress")
    End Set
  End Property

  Public Property DataDictionary() As Dictionary(Of String, String)
    Get
      Return m_DataDictionary
    End Get
    Set(ByVal value As Dictionary(Of String, String))
      m_DataDictionary = value
      RaisePropertyChanged("DataDictionary")
    End Set
  End Property

  Public Property CustomDataDictionary() As Dictionary(Of String, String)
    Get
      Return m_CustomDataDictionary
    End Get
    Set(ByVal value As Dictionary(Of String, String))
      m_CustomDataDictionary = value
      RaisePropertyChanged("CustomDataDictionary")
    End Set
  End Property

  Public Property SentByLevels() As List(Of SentByLevel)
    Get
      Return m_SentByLevels
    End Get
    Set(ByVal value As List(Of SentByLevel))
      m_SentByLevels = value
    End Set
  End Property

  Public Property SelectedSentByLevel() As SentByLevel
    Get
      ' Lazily picks the sender level whose Name equals the configured default sender when none is
      ' selected; if none matches it stays Nothing and the lookup repeats on the next read.
      If m_SelectedSentByLevel Is Nothing AndAlso SentByLevels IsNot Nothing AndAlso SystemConfiguration.Current.DefaultSenderEmailAddress IsNot Nothing Then
        m_SelectedSentByLevel = (From _item In SentByLevels Where _item.Name = SystemConfiguration.Current.DefaultSenderEmailAddress Select _item).FirstOrDefault
      End If
      Return m_SelectedSentByLevel
    End Get
    Set(ByVal value As SentByLevel)
      m_SelectedSentByLevel = value
      RaisePropertyChanged("SelectedSentByLevel")
    End Set
  End Property

  Public Property MessageSubject() As String
    Get
      Return m_MessageSubject
    End Get
    Set(ByVal value As String)
      m_MessageSubject = value
      RaisePropertyChanged("MessageSubject")
    End Set
  End Property

  Public Property ParentDataDictionary() As Dictionary(Of String, String)
    Get
      Return m_ParentDataDictionary
    End Get
    Set(ByVal value As Dictionary(Of String, String))
      m_ParentDataDictionary = value
      RaisePropertyChanged("ParentDataDictionary")
    End Set
  End Property

  Private ReadOnly Property SentByEmailAddress As String
    Get
      If SelectedSentByLevel Is Nothing Then
        ' With no sender level chosen, email goes out from the configured default sender address.
        Return SystemConfiguration.Current.DefaultSenderEmailAddress
      Else
        Return SelectedSentByLevel.EmailAddress
      End If
    End Get
  End Property

#End Region

#Region "Events"
#Region "OKButtonPressed"
  Public Event OKButtonPressed()
#End Region

#Region "CancelButtonPressed"
  Public Event CancelButtonPressed()
#End Region
#End Region

#Region "Constructor"

  Public Sub New(ByVal Vendor As Tormevo.Model.Vendor, ByVal TemplateType As CommunicationTemplateType,
                 ByVal VendorAuthorizationStepID As Integer?, ByVal VendorPriceSurveyID As Integer?, ByVal VendorMonitorVisitID As Integer?,
                 ByVal PeerGroupID As Integer?, ByVal InvestigationID As Integer?, ByVal PriceAnalysisID As Integer?, ByVal VendorViolationCmpID As Integer?,
                 ByVal VendorDisqualificationID As Integer?, ByVal VendorStaffEventID As Integer?, ByVal VendorAppealID As Integer?)

    ' Runs first so SelectedSentByLevel already holds its default before any binding reads it.
    GetSentByLevels()

    ' Fills m_DataDictionary in place with the placeholder values for this template type, vendor
    ' and the related record IDs passed in.
    CommunicationDataDictionaryFactory.GetDataDictionary(TemplateType, Vendor.ID, VendorAuthorizationStepID,
                                                         VendorPriceSurveyID, VendorMonitorVisitID, PeerGroupID, InvestigationID,
                                                         PriceAnalysisID, VendorViolationCmpID, VendorDisqualificationID, VendorStaffEventID, VendorAppealID, 0D).PopulateValues(Me.m_DataDictionary)

    ' The parent dictionary starts as a copy of the vendor dictionary, so a key written through
    ' ParentDataDictionary, such as <ADDRESS_BLOCK>, does not change what DataDictionary returns,
    ' and the reverse.
    m_ParentDataDictionary = New Dictionary(Of String, String)(m_DataDictionary)

    ' The Count check below needs this lookup to return a list, even an empty one.
    Templates = Model.VendorCommunication.GetCommunicationTemplatesByType(TemplateType)

    ' Only a single, unambiguous template is preselected; with zero or several the user must
    ' choose, and ValidateCheck rejects a send without one. This assignment runs CheckEmailAddress
    ' while the preference is still Nothing, so it changes nothing yet.
    If Templates.Count = 1 Then
      SelectedTemplate = Templates.Item(0)
    End If

    ' Order matters: this sets EmailAvailable to False through CheckEmailOK, because VendorEmailOK
    ' is still False, and the vendor assignment below then lets CheckEmailAddress overwrite it
    ' from the actual contact data. Placed after that assignment, it would leave email unavailable
    ' whatever the addresses were.
    TemplateEmailOK = True

    ' get address and email address for the vendor
    CommunicationVendor = Vendor
    CheckVendorContactInfo(CommunicationVendor)

    ' Cleared last so the popup starts out unmodified, whatever the setup assignments above did to
    ' the flag.
    PageIsDirty = False


  End Sub

#End Region

#Region "Commands"

  Public ReadOnly Property SendCommand() As ICommand
    Get
      ' Each read builds a new RelayCommand; send, reprint and preview are disabled while the page
      ' is read-only, while cancel and OK are always enabled.
      Return New RelayCommand(AddressOf OnSend, Function() Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property BPCancelCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get
  End Property

  Public ReadOnly Property OK() As ICommand
    Get
      Return New RelayCommand(AddressOf OnOK)
    End Get
  End Property

  Public ReadOnly Property Reprint() As ICommand
    Get
      Return New RelayCommand(AddressOf OnReprint, Function() Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property DisplayPreview() As ICommand
    Get
      Return New RelayCommand(AddressOf OnDisplayPreview, Function() Not PageIsReadOnly)
    End Get
  End Property

#End Region

#Region "Methods and Functions"

#Region "CheckEmailOK"
  Private Sub CheckEmailOK()
    EmailAvailable = TemplateEmailOK And VendorEmailOK
  End Sub
#End Region

#Region "CheckVendorContactInfo"
  Private Sub CheckVendorContactInfo(ByVal CommunicationVendor As Tormevo.Model.Vendor)
    ' A new Address with its own State is filled field by field, so VendorAddress shares no
    ' objects with the vendor model; it is written through the field, so no VendorAddress change
    ' notification is raised.
    Me.m_VendorAddress = New Tormevo.Model.Address
    Me.m_VendorAddress.State = New Model.Lookup.State

    With CommunicationVendor

      ' The physical address is copied first and the mailing address, when present, overwrites
      ' every field, so mailing wins; with neither, the address keeps whatever a new Address
      ' holds.
      If CommunicationVendor.CurrentPhysicalAddress IsNot Nothing Then
        Me.m_VendorAddress.StreetAddress1 = .CurrentPhysicalAddress.StreetAddress1
        Me.m_VendorAddress.StreetAddress2 = .CurrentPhysicalAddress.StreetAddress2
        Me.m_VendorAddress.City = .CurrentPhysicalAddress.City
        Me.m_VendorAddress.State.ID = .CurrentPhysicalAddress.State.ID
        Me.m_VendorAddress.State.Name = .CurrentPhysicalAddress.State.Name
        Me.m_VendorAddress.ZipCode = .CurrentPhysicalAddress.ZipCode
      End If

      If CommunicationVendor.MailingAddress IsNot Nothing Then
        Me.m_VendorAddress.StreetAddress1 = .MailingAddress.StreetAddress1
        Me.m_VendorAddress.StreetAddress2 = .MailingAddress.StreetAddress2
        Me.m_VendorAddress.City = .MailingAddress.City
        Me.m_VendorAddress.State.ID = .MailingAddress.State.ID
        Me.m_VendorAddress.State.Name = .MailingAddress.State.Name
        Me.m_VendorAddress.ZipCode = .MailingAddress.ZipCode
      End If

      ' The email comes from a separate lookup by vendor ID, not from the vendor object, and is
      ' stored through the property so bindings see it.
      VendorEmailAddress = Model.VendorCommunication.GetVendorEmailAddressByID(.ID)
      If .VendorParentID.HasValue Then
        ' Loads the parent record onto the vendor object itself, so the caller's Vendor instance
        ' is changed.
        .VendorParent = Model.VendorParent.GetVendorParent(.VendorParentID.Value)
        ' Preference IDs 1, 2 and 3 map to Corporate, Vendor and Both; any other ID leaves
        ' m_CommunicationPreference as it was, Nothing on the first call. Parent contact data is
        ' loaded only for Corporate and Both, the two cases that address the parent.
        Select Case .VendorParent.CommunicationPreference.ID
          Case 1
            m_CommunicationPreference = "Corporate"
            If .VendorParent IsNot Nothing Then
              GetVendorParentContactInfo(CommunicationVendor)
            End If
          Case 2
            m_CommunicationPreference = "Vendor"
          Case 3
            m_CommunicationPreference = "Both"
            If .VendorParent IsNot Nothing Then
              GetVendorParentContactInfo(CommunicationVendor)
            End If
        End Select
      Else
        ' A vendor without a parent always communicates with the vendor alone.
        m_CommunicationPreference = "Vendor"
      End If
      ' Rechecks email availability now that the preference and both email addresses are known.
      CheckEmailAddress()
    End With

  End Sub
#End Region

#Region "CheckEmailAddress"
  Private Sub CheckEmailAddress()
    ' Corporate needs a parent email, Vendor a vendor email and Both either one. Trim(x) > "" is
    ' True for any non-blank text; a vendor email of "   " trims to "" and fails. On failure email
    ' is switched off and print on; on success DoEmail and DoPrint keep the user's choice. An
    ' unset preference matches no case and changes nothing.
    Select Case m_CommunicationPreference
      Case "Corporate"
        If ParentEmailAddress IsNot Nothing AndAlso Trim(ParentEmailAddress) > "" Then
          EmailAvailable = True
        Else
          EmailAvailable = False
          DoEmail = False
          DoPrint = True
        End If
      Case "Vendor"
        If VendorEmailAddress IsNot Nothing AndAlso Trim(VendorEmailAddress) > "" Then
          EmailAvailable = True
        Else
          EmailAvailable = False
          DoEmail = False
          DoPrint = True
        End If
      Case "Both"
        If (VendorEmailAddress IsNot Nothing AndAlso Trim(VendorEmailAddress) > "") Or _
          (ParentEmailAddress IsNot Nothing AndAlso Trim(ParentEmailAddress) > "") Then
          EmailAvailable = True
        Else
          EmailAvailable = False
          DoEmail = False
          DoPrint = True
        End If
    End Select
  End Sub
#End Region

#Region "GetVendorParentContactInfo"
  Private Sub GetVendorParentContactInfo(ByVal Vendor As Tormevo.Model.Vendor)
    With Vendor
      ' The parent address and office email are copied only when the parent has a mailing address;
      ' otherwise both keep their earlier values, Nothing on first use, and the send paths then
      ' skip the parent for email and mail.
      If .VendorParent.MailingAddress IsNot Nothing Then
        m_ParentAddress = New Tormevo.Model.Address
        m_ParentAddress.State = New Model.Lookup.State
        m_ParentAddress.StreetAddress1 = .VendorParent.MailingAddress.StreetAddress1
        m_ParentAddress.StreetAddress2 = .VendorParent.MailingAddress.StreetAddress2
        m_ParentAddress.City = .VendorParent.MailingAddress.City
        m_ParentAddress.State.ID = .VendorParent.MailingAddress.State.ID
        m_ParentAddress.State.Name = .VendorParent.MailingAddress.State.Name
        m_ParentAddress.ZipCode = .VendorParent.MailingAddress.ZipCode
        ' Fields are set directly, so ParentAddress and ParentEmailAddress raise no change
        ' notification here.
        m_ParentEmailAddress = .VendorParent.OfficeEmailAddress
      End If
    End With
  End Sub
#End Region

#Region "Validate Check"
  ''' <summary>
  ''' Adds one error per failed rule and reports success only when the collection is empty, so
  ''' callers must clear earlier errors first, as OnSend and OnDisplayPreview do. The
  ''' RaisePropertyChanged calls re-notify each failing property so its bound control can show the
  ''' error.
  ''' </summary>
  Private Function ValidateCheck() As Boolean

    If SelectedTemplate Is Nothing Then
      AddValidationError("SelectedTemplate", StringTable.Vendor.Communication.SelectedTemplate, MessageType.Erratum)
      RaisePropertyChanged("SelectedTemplate")
    End If

    If String.IsNullOrEmpty(MessageSubject) Then
      AddValidationError("MessageSubject", StringTable.Vendor.Communication.MessageSubject, MessageType.Erratum)
      RaisePropertyChanged("MessageSubject")
    End If


    ' Both delivery options off is an error, reported under DoPrint so the print option's control
    ' shows it.
    If DoEmail = False And
       DoPrint = False Then
      AddValidationError("DoPrint", StringTable.Vendor.Communication.NoContactMethodSelected, MessageType.Erratum)
      RaisePropertyChanged("DoPrint")
    End If

    ' Reading SelectedSentByLevel can select the configured default on the fly, so this fails only
    ' when no level was chosen and none matches; the error is filed under the SelectedTemplate
    ' key.
    If SelectedSentByLevel Is Nothing Then
      AddValidationError("SelectedTemplate", StringTable.Vendor.Communication.NoSelectedSentByLevel, MessageType.Erratum)
      RaisePropertyChanged("SelectedTemplate")
    End If

    If ValidationErrors.Count = 0 Then
      Return True
    Else
      Return False
    End If

  End Function
#End Region

#Region "PrepDataDictionary"
  ''' <summary>
  '''   Creates the DataDictionary for the current Vendor
  ''' </summary>
  Private Sub PrepDataDictionary(ByVal VendorInfo As Tormevo.Model.Vendor)

    ' Code to override for the specific ViewModel
    If CustomDataDictionary Is Nothing Then

    End If

    ' This replaces the dictionary built in the constructor, keeping only the
    ' CustomDataDictionary entries.
    m_DataDictionary = New Dictionary(Of String, String)

    ' The new dictionary starts empty, so every custom entry is added and the result is empty when
    ' CustomDataDictionary is Nothing. Because the field is replaced rather than cleared, anything
    ' still holding the earlier dictionary keeps the old instance, and no DataDictionary change
    ' notification is raised.
    If CustomDataDictionary IsNot Nothing Then
      For Each kvp In CustomDataDictionary
        If (From _i In m_DataDictionary Where _i.Key = kvp.Key).Count = 0 Then
          m_DataDictionary.Add(kvp.Key, kvp.Value)
        End If
      Next
    End If

  End Sub
#End Region

#Region "PrepParentDataDictionary"
  ''' <summary>
  '''   Creates the DataDictionary for the current Parent Vendor
  ''' </summary>
  Private Sub PrepParentDataDictionary(ByVal VendorParentInfo As Tormevo.Model.VendorParent)

    ' Code to override for the specific ViewModel
    If CustomDataDictionary Is Nothing Then

    End If

    ' Likewise, this replaces the parent dictionary with only the custom entries.
    m_ParentDataDictionary = New Dictionary(Of String, String)

    ' Same rule as PrepDataDictionary: the parent dictionary ends up holding exactly the custom
    ' entries, or none, and holders of the old instance keep it.
    If CustomDataDictionary IsNot Nothing Then
      For Each kvp In CustomDataDictionary
        If (From _i In m_ParentDataDictionary Where _i.Key = kvp.Key).Count = 0 Then
          m_ParentDataDictionary.Add(kvp.Key, kvp.Value)
        End If
      Next
    End If

  End Sub
#End Region

#Region "Get Sent By  Levels"

  Private Sub GetSentByLevels()
    ' Writes the fields directly, without change notifications, since it runs in the constructor
    ' before any binding.
    m_SentByLevels = CommunicationHelper.GetSentByEmailLevelsDefault

    'set the default sent by address based on the one (if any) in the configuration table
    '   If there's none there, set it to the first one in the list of valid addresses
    If m_SentByLevels IsNot Nothing Then
      ' Example: levels named A and B with a configured default of B selects B; a default of C, or
      ' none configured, matches nothing and the fallback below picks A. An empty list leaves no
      ' selection, which ValidateCheck then reports.
      If Not String.IsNullOrEmpty(SystemConfiguration.Current.DefaultSenderEmailAddress) Then
        m_SelectedSentByLevel = (From _item In SentByLevels Where _item.Name = SystemConfiguration.Current.DefaultSenderEmailAddress Select _item).FirstOrDefault
      End If
    End If

    If m_SelectedSentByLevel Is Nothing AndAlso m_SentByLevels IsNot Nothing Then
      m_SelectedSentByLevel = m_SentByLevels.FirstOrDefault
    End If

  End Sub

#End Region

#Region "OnCancel"
  Private Sub OnCancel(ByVal NavigateTo As Object)
    ' Closing raises PopupClosed through the ShowPopup setter; listeners are then told through
    ' OKButtonPressed, the same event OnOK raises, and nothing is sent.
    ShowPopup = False
    RaiseEvent OKButtonPressed()
  End Sub

#End Region

#Region "OnSend"
  Private Sub OnSend(ByVal NavigateTo As Object)
    ' Errors from an earlier attempt are cleared so ValidateCheck counts only this attempt's.
    ClearAllValidationErrors()

    If ValidateCheck() Then
      ' A do-not-contact vendor needs an explicit Yes; ProcessSend is the dialog callback and
      ' receives the button pressed. Otherwise a synthesized Yes sends at once, so both routes
      ' share one code path.
      If CommunicationVendor.DoNotContact.GetValueOrDefault Then
        ShowMessageBox(StringTable.Vendor.Confirmation.ConfirmContactDNCVendor, "Vendor set 'Do Not Contact'", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf ProcessSend, False)
      Else
        ProcessSend(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Yes))
      End If
    Else
      IsValidationErrorSummaryVisible = True
    End If
  End Sub

  Private Sub ProcessSend(ByVal ButtonPressed As MessageBoxButtonPressedEventArgs)
    If ButtonPressed.Result = MessageBoxResult.Yes Then

      ' Email goes out before print; each helper adds its own validation error when it finds no
      ' recipient, without stopping the other.
      If DoEmail Then
        PrepAndSendEmail()
      End If

      If DoPrint Then
        PrepAndSendPrintMail()

      End If

      ' After a print the popup stays open and swaps to the verification controls, where Reprint
      ' and OK take over; an email-only send closes at once. Errors added by the send helpers do
      ' not change this branch, so an email-only send with no recipients still closes and reports
      ' completion.
      If DoPrint Then
        ShowPrint = False
        ShowPrintVerification = True
      Else
        ShowPopup = False
        RaiseEvent OKButtonPressed()
        Dim msg As New StatusMessageEventArgs(StringTable.Vendor.Communication.NotificationComplete, StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(msg)
      End If

    End If

  End Sub

#End Region

#Region "OnOK"
  Private Sub OnOK(ByVal param As Object)
    ' Ends the print verification step: closes the popup, signals OKButtonPressed and posts the
    ' same completion status as an email-only send.
    ShowPopup = False
    RaiseEvent OKButtonPressed()
    Dim msg As New StatusMessageEventArgs(StringTable.Vendor.Communication.NotificationComplete, StatusMessageTypeEnum.Informational)
    EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(msg)
  End Sub
#End Region

#Region "OnReprint"
  Private Sub OnReprint(ByVal param As Object)
    ' Rebuilds the payloads from the current addresses and dictionaries and prints again; nothing
    ' happens if print was not chosen.
    If DoPrint Then
      PrepAndSendPrintMail()
    End If
  End Sub
#End Region

#Region "PrepAndSendEmail"
  Private Sub PrepAndSendEmail()
    Dim vpayload As New List(Of VendorCommunicationPayload)

    '       If CommunicationPreference is "Vendor" or "Both", generate/send email to Vendor
    If (m_CommunicationPreference = "Vendor" Or m_CommunicationPreference = "Both") And VendorEmailAddress IsNot Nothing Then

      Dim VendorAddressBlock As String
      ' The first line is the name of VendorShell.CurrentVendor, while the IDs below come from
      ' CommunicationVendor. Example with name N, street S1, empty street two, city C, state ST
      ' and zip Z: "N", "S1" and "C, ST Z" joined by line breaks; an empty or Nothing second
      ' street line is left out.
      VendorAddressBlock = VendorShell.CurrentVendor.Name & vbNewLine
      VendorAddressBlock = VendorAddressBlock & VendorAddress.StreetAddress1 & vbNewLine
      If VendorAddress.StreetAddress2 IsNot Nothing Then
        If VendorAddress.StreetAddress2.Length > 0 Then
          VendorAddressBlock = VendorAddressBlock & VendorAddress.StreetAddress2 & vbNewLine
        End If
      End If
      VendorAddressBlock = VendorAddressBlock & VendorAddress.City & ", " & VendorAddress.State.Name & " " & VendorAddress.ZipCode
      ' Remove does nothing when the key is absent, while Add would throw on an existing key, so
      ' the pair replaces any block left by an earlier send or preview.
      DataDictionary.Remove("<ADDRESS_BLOCK>")
      DataDictionary.Add("<ADDRESS_BLOCK>", VendorAddressBlock)

      Dim vendorPayload As New VendorCommunicationPayload
      vendorPayload.VendorID = CommunicationVendor.ID
      vendorPayload.WicID = CommunicationVendor.WicId
      vendorPayload.DeliveryType = CommunicationDeliveryType.Email
      vendorPayload.Address = VendorEmailAddress
      vendorPayload.DataDictionary = DataDictionary
      vpayload.Add(vendorPayload)

    End If

    '       If CommunicationPreference is "Corporate" or "Both", generate/send email to Parent
    If (m_CommunicationPreference = "Corporate" Or m_CommunicationPreference = "Both") And ParentEmailAddress IsNot Nothing Then
      ' Reached only with a parent email, which GetVendorParentContactInfo sets together with
      ' ParentAddress; the name line uses VendorShell.CurrentVendor's parent.
      Dim ParentAddressBlock As String
      ParentAddressBlock = VendorShell.CurrentVendor.VendorParent.Name & vbNewLine
      ParentAddressBlock = ParentAddressBlock & ParentAddress.StreetAddress1 & vbNewLine
      If ParentAddress.StreetAddress2 IsNot Nothing Then
        If ParentAddress.StreetAddress2.Length > 0 Then
          ParentAddressBlock = ParentAddressBlock & ParentAddress.StreetAddress2 & vbNewLine
        End If
      End If
      ParentAddressBlock = ParentAddressBlock & ParentAddress.City & ", " & ParentAddress.State.Name & " " & ParentAddress.ZipCode
      ' The parent dictionary is separate from DataDictionary, so each recipient's document gets
      ' its own address block.
      ParentDataDictionary.Remove("<ADDRESS_BLOCK>")
      ParentDataDictionary.Add("<ADDRESS_BLOCK>", ParentAddressBlock)

      Dim parentPayload As New VendorCommunicationPayload
      parentPayload.VendorID = CommunicationVendor.ID
      parentPayload.WicID = CommunicationVendor.WicId
      parentPayload.DeliveryType = CommunicationDeliveryType.Email
      parentPayload.Address = ParentEmailAddress
      parentPayload.DataDictionary = ParentDataDictionary
      vpayload.Add(parentPayload)

    End If

    ' Each payload is emailed separately from SentByEmailAddress with the same template and
    ' subject. With no payload an error naming the preference is added under DoEmail, but nothing
    ' is thrown.
    If vpayload.Count > 0 Then
      For Each p In vpayload
        Model.VendorCommunication.EmailVendorCommunication(SelectedTemplate, p, MessageSubject, p.Address, SentByEmailAddress, True)
      Next
    Else
      AddValidationError("DoEmail", "No email contacts are available for this vendor (Communication Preference: " & m_CommunicationPreference & ")", MessageType.Erratum)
      RaisePropertyChanged("DoEmail")
    End If
  End Sub
#End Region

#Region "PrepAndSendPrintMail"
  Private Sub PrepAndSendPrintMail()
    Dim vpayload As New List(Of VendorCommunicationPayload)


    ' Generate Vendor mailings, if indicated by Communication Preference
    If m_CommunicationPreference = "Vendor" Or m_CommunicationPreference = "Both" Then
      '       If CommunicationPreference is "Vendor" or "Both", generate/send Vendor mailing
      ' Build Address Block
      Dim VendorAddressBlock As String
      ' Unlike the email path, the vendor mailing for Vendor and Both is built without checking
      ' that an address was found, so it uses whatever VendorAddress holds.
      VendorAddressBlock = VendorShell.CurrentVendor.Name & vbNewLine
      VendorAddressBlock = VendorAddressBlock & VendorAddress.StreetAddress1 & vbNewLine
      If VendorAddress.StreetAddress2 IsNot Nothing Then
        If VendorAddress.StreetAddress2.Length > 0 Then
          VendorAddressBlock = VendorAddressBlock & VendorAddress.StreetAddress2 & vbNewLine
        End If
      End If
      VendorAddressBlock = VendorAddressBlock & VendorAddress.City & ", " & VendorAddress.State.Name & " " & VendorAddress.ZipCode
      DataDictionary.Remove("<ADDRESS_BLOCK>")
      DataDictionary.Add("<ADDRESS_BLOCK>", VendorAddressBlock)

      ' Build Vendor Payload
      Dim vendorPayload As New VendorCommunicationPayload
      vendorPayload.VendorID = CommunicationVendor.ID
      vendorPayload.WicID = CommunicationVendor.WicId
      vendorPayload.DeliveryType = CommunicationDeliveryType.Mail
      ' Mail payloads carry a recipient Name instead of an email Address.
      vendorPayload.Name = CommunicationVendor.Name
      vendorPayload.DataDictionary = DataDictionary
      vpayload.Add(vendorPayload)

    End If

    ' Like the email path, the parent mailing is skipped when the parent had no mailing
    ' address and ParentAddress is Nothing.
    If (m_CommunicationPreference = "Corporate" Or m_CommunicationPreference = "Both") And ParentAddress IsNot Nothing Then
      '       If CommunicationPreference is "Corporate" or "Both", generate/send print mail to Parent
      'Build Address Block
      Dim ParentAddressBlock As String
      ParentAddressBlock = VendorShell.CurrentVendor.VendorParent.Name & vbNewLine
      ParentAddressBlock = ParentAddressBlock & ParentAddress.StreetAddress1 & vbNewLine
      If ParentAddress.StreetAddress2 IsNot Nothing Then
        If ParentAddress.StreetAddress2.Length > 0 Then
          ParentAddressBlock = ParentAddressBlock & ParentAddress.StreetAddress2 & vbNewLine
        End If
      End If
      ParentAddressBlock = ParentAddressBlock & ParentAddress.City & ", " & ParentAddress.State.Name & " " & ParentAddress.ZipCode
      ParentDataDictionary.Remove("<ADDRESS_BLOCK>")
      ParentDataDictionary.Add("<ADDRESS_BLOCK>", ParentAddressBlock)

      ' Build Parent Payload
      Dim parentPayload As New VendorCommunicationPayload
      parentPayload.VendorID = CommunicationVendor.ID
      parentPayload.WicID = CommunicationVendor.WicId
      parentPayload.DeliveryType = CommunicationDeliveryType.Mail
      ' The payload name comes from CommunicationVendor's parent, while the block's first line
      ' uses VendorShell.CurrentVendor's parent.
      parentPayload.Name = CommunicationVendor.VendorParent.Name
      parentPayload.DataDictionary = ParentDataDictionary
      vpayload.Add(parentPayload)

    End If

    ' Each payload is printed with the shared template and subject; with none, an error is added
    ' under DoPrint and the method returns normally.
    If vpayload.Count > 0 Then
      For Each p In vpayload
        Model.VendorCommunication.PrintVendorCommunication(SelectedTemplate, p, MessageSubject, True)
      Next
    Else
      AddValidationError("DoPrint", "No print contacts are available for this vendor (Communication Preference: " & m_CommunicationPreference & ")", MessageType.Erratum)
      RaisePropertyChanged("DoPrint")
    End If

  End Sub
#End Region

#Region "OnDisplayPreview"
  Private Sub OnDisplayPreview(ByVal param As Object)

    Dim ArbitraryDateTime As Date = TormevoDateTime.Now
    Dim time As String = "HHmmss"

    Dim strFilePrefix As String = ArbitraryDateTime.ToString(time)

    Dim strCurrentDirectory As String = AppDomain.CurrentDomain.BaseDirectory

    ' A failure while generating the PDF propagates, but IsPageLoading is still reset at the
    ' end.
    IsPageLoading = True
    Try
    ClearAllValidationErrors()

    If ValidateCheck() Then

      ' Starts as a one-byte array; if neither branch below runs, for example Corporate with no
      ' ParentAddress, this array is what gets saved and opened.
      Dim ByteArray(0) As Byte
      ' Built from the named endpoint configuration and always closed or aborted in the Finally
      ' below.
      Dim DocGenService As New DocumentGenerationDataService.DocumentGenerationDataServiceClient("WSHttpBinding_IDocumentGenerationDataService")
      Try

      ' An endpoint holds at most one behavior per type, so the existing ClientCredentials
      ' behavior is removed before the one from DataServiceBase is added; a second of the same
      ' type would make Add throw.
      Dim CC As System.ServiceModel.Description.ClientCredentials = DocGenService.ChannelFactory.Endpoint.Behaviors.Find(Of System.ServiceModel.Description.ClientCredentials)()
      DocGenService.ChannelFactory.Endpoint.Behaviors.Remove(CC)

      ' Add Credentials to SRS Call
      Dim ds As New DataServiceBase
      DocGenService.ChannelFactory.Endpoint.Behaviors.Add(ds.GetClientCredentials(True))

      If m_CommunicationPreference = "Vendor" Or m_CommunicationPreference = "Both" Then
        ' Generate PDF of the selected Template
        ' Build Address Block
        Dim VendorAddressBlock As String
        VendorAddressBlock = VendorShell.CurrentVendor.Name & vbNewLine
        VendorAddressBlock = VendorAddressBlock & VendorAddress.StreetAddress1 & vbNewLine
        If VendorAddress.StreetAddress2 IsNot Nothing Then
          If VendorAddress.StreetAddress2.Length > 0 Then
            VendorAddressBlock = VendorAddressBlock & VendorAddress.StreetAddress2 & vbNewLine
          End If
        End If
        VendorAddressBlock = VendorAddressBlock & VendorAddress.City & ", " & VendorAddress.State.Name & " " & VendorAddress.ZipCode
        DataDictionary.Remove("<ADDRESS_BLOCK>")
        DataDictionary.Add("<ADDRESS_BLOCK>", VendorAddressBlock)

        ' With preference Both, the parent branch below also runs and its PDF replaces this one,
        ' so the preview shows the parent version.
        ByteArray = DocGenService.GeneratePDFFromWord(SelectedTemplate.Location, DataDictionary)

      End If

      ' Unlike the vendor branch, the parent branch requires ParentAddress, since building the
      ' block dereferences it.
      If (m_CommunicationPreference = "Corporate" Or m_CommunicationPreference = "Both") And ParentAddress IsNot Nothing Then
        ' Generate PDF of the selected Template
        ' Build Address Block
        Dim ParentAddressBlock As String
        ParentAddressBlock = VendorShell.CurrentVendor.VendorParent.Name & vbNewLine
        ParentAddressBlock = ParentAddressBlock & ParentAddress.StreetAddress1 & vbNewLine
        If ParentAddress.StreetAddress2 IsNot Nothing Then
          If ParentAddress.StreetAddress2.Length > 0 Then
            ParentAddressBlock = ParentAddressBlock & ParentAddress.StreetAddress2 & vbNewLine
          End If
        End If
        ParentAddressBlock = ParentAddressBlock & ParentAddress.City & ", " & ParentAddress.State.Name & " " & ParentAddress.ZipCode
        ParentDataDictionary.Remove("<ADDRESS_BLOCK>")
        ParentDataDictionary.Add("<ADDRESS_BLOCK>", ParentAddressBlock)
        ByteArray = DocGenService.GeneratePDFFromWord(SelectedTemplate.Location, ParentDataDictionary)
      End If

      Finally
        ' Close on a faulted WCF channel throws, so a faulted client is aborted instead.
        If DocGenService.State = System.ServiceModel.CommunicationState.Faulted Then
          DocGenService.Abort()
        Else
          DocGenService.Close()
        End If
      End Try

      ' Save PDF then open for preview
      Dim MyFileStorage As FileStorage = New FileStorage
      Dim TempPDF As String
      ' Writes the bytes to an isolated storage file with a .pdf extension and gets back the path
      ' handed to the viewer.
      TempPDF = MyFileStorage.ImportBytesToIsolatedStorageFile(ByteArray, ".pdf")
      Try
        ' Give the file handle to the system and let it sort out the rest
        RawPrinterHelper.OpenToPrintDocument(TempPDF)
      Catch ex As Exception
        ' A failure to open the file is logged and shown as a warning rather than propagated, so
        ' the popup stays usable.
        ExceptionLog.AddEntry("PDF Preview Error", ex)
        PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, StatusMessageTypeEnum.Warning)
      End Try

    Else
      ' Validation failure skips generation and shows the error summary; IsPageLoading is still
      ' reset in the Finally.
      IsValidationErrorSummaryVisible = True
    End If
    Finally
    IsPageLoading = False
    End Try

  End Sub


#End Region

#End Region

End Class
