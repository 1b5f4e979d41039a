' Drives an editing screen for a vendor's parent corporation: its name, tax ID, physical and
' mailing addresses, office phone, fax and email, a communication preference chosen through three
' flags, its contact persons and owners, and corporate banking information. The constructor hands
' the model to InitializeProperties, which fills the presentation fields through their setters;
' each setter validates, marks the page dirty and raises change notifications. OnSave runs
' pre-save validation, copies the fields back into a model object (a fresh one for an existing
' record), saves it, rebuilds the owner and contact lists from the saved result and then navigates
' away. Contact, owner, banking and label-printing work happens in popup view models, whose button
' events call back into handlers here. Errors from the two address sub-view-models are merged into
' this view model's ValidationErrors.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Tormevo.Framework.WPF

''' <summary>
''' Implements IOverrideShowVendorHeader through the auto-property DoNotShowVendorHeader, which the
''' constructor sets from the vendor that was passed in.
''' </summary>
Public Class VendorParent
    Inherits ViewModelBase
    Implements IOverrideShowVendorHeader


#Region "Model"
    Private m_ID As Integer
    Private m_CorporateName As String = Nothing
    ''' <summary>
    ''' Holds the bank info last taken from the banking popup by its save or delete handler; the
    ''' cancel handler resets it to Nothing.
    ''' </summary>
    Private m_CorporateBank As CorporateBankInfo
    ''' <summary>
    ''' Backing field of PopupSelectedCorporateBank, the banking popup currently bound to the view.
    ''' </summary>
    Private m_CorporateBankPopup As CorporateBankingInformation
    Private m_TaxID As String
    ''' <summary>
    ''' The mailing address sub-view-model. The IsMailingAddressDifferent setter replaces it with a
    ''' blank one whenever that flag is set False, so code that holds an older instance can end up
    ''' with a stale object.
    ''' </summary>
    Private m_MailingAddressVM As AddressControlVM
    ''' <summary>
    ''' The physical address sub-view-model, built once in InitializeProperties. Its Address is read
    ''' field by field in OnSave.
    ''' </summary>
    Private m_PhysicalAddressVM As AddressControlVM
    ''' <summary>
    ''' Together with m_TempPhysicalAddress, it is passed as the copy target to Address.CopyObject
    ''' when an existing record loads. The mailing copy is made only when a separate mailing address
    ''' exists.
    ''' </summary>
    Private m_TempMailingAddress As TormeVo.Model.Address
    Private m_TempPhysicalAddress As TormeVo.Model.Address
    Private m_IsMailingAddressDifferent As Boolean
    Private m_AuditDetailsVM As AuditDetails
    Private m_OfficePhoneID As Integer
    Private m_OfficePhone As String
    Private m_OfficeFaxID As Integer
    Private m_OfficeFax As String
    Private m_OfficeEmailAddress As String
    ''' <summary>
    ''' Holds the preference ID that OnSave writes to the model: 1 for corporate, 2 for vendor, 3
    ''' for both. Only a flag set True changes it, so setting a flag back to False leaves the last
    ''' ID in place.
    ''' </summary>
    Private m_CommunicationPreferenceID As Integer
    Private m_CommunicationPreference As Tormevo.Model.Lookup.CommunicationPreference
    Private m_IsEnabled As Boolean = True
    Private m_IsChecked As Boolean = False
    ''' <summary>
    ''' The three communication flags. Validation requires at least one of them to be True, and the
    ''' setters do not clear the other two.
    ''' </summary>
    Private m_IsCorporate As Boolean
    Private m_Isvendor As Boolean
    Private m_IsBoth As Boolean
    ''' <summary>
    ''' Set True by OnAddOwner and False by OnEditVendorOwner, so the owner popup can read IsNew to
    ''' tell whether it is adding or editing.
    ''' </summary>
    Private m_IsNew As Boolean

#End Region

    ''' <summary>
    ''' Filled only for saved records (ID &gt; 0) by InitializeAuditDetails, so it stays Nothing for
    ''' a new parent.
    ''' </summary>
    Public Property AuditDetailsVM As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(ByVal value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    Public ReadOnly Property IsNew As Boolean
        Get
            Return m_IsNew
        End Get
    End Property

#Region "Methods"


#End Region


    Private m_VendorParent As TormeVo.Model.VendorParent
    ''' <summary>
    ''' The setter swaps in a new model and then points that model's two addresses at the Address
    ''' objects of the address sub-view-models. It therefore needs both sub-view-models to exist,
    ''' which is only true once the constructor has run.
    ''' </summary>
    Public Property VendorParent() As TormeVo.Model.VendorParent
        Get
            Return (m_VendorParent)
        End Get
        Set(value As Model.VendorParent)
            m_VendorParent = value
            m_VendorParent.PhysicalAddress = m_PhysicalAddressVM.Address
            m_VendorParent.MailingAddress = m_MailingAddressVM.Address
        End Set
    End Property

#Region "Presentation Properties"

    ''' <summary>
    ''' Validate runs before the notification is raised, and Validate itself also raises a change
    ''' for "CorporateName", so bindings are notified twice. Because the setter marks the page
    ''' dirty, loading a record through it makes the page dirty, and the constructor resets that
    ''' afterwards.
    ''' </summary>
    Public Property CorporateName() As String
        Get
            Return (m_CorporateName)
        End Get
        Set(value As String)
            m_CorporateName = value
            Validate("CorporateName")
            PageIsDirty = True
            RaisePropertyChanged("CorporateName")
        End Set
    End Property

    ''' <summary>
    ''' Required and limited to 20 characters by Validate. It goes into FederalTaxId on save.
    ''' </summary>
    Public Property TaxID() As String
        Get
            Return (m_TaxID)
        End Get
        Set(value As String)
            m_TaxID = value
            Validate("TaxID")
            PageIsDirty = True
            RaisePropertyChanged("TaxID")
        End Set
    End Property

    ''' <summary>
    ''' Copied from the model on load. OnSave takes the address IDs from the loaded model instead of
    ''' from this property.
    ''' </summary>
    Public Property MailingAddressID As Integer

    Public ReadOnly Property MailingAddressVM() As AddressControlVM
        Get
            Return m_MailingAddressVM
        End Get
    End Property
    Public Property PhysicalAddressID As Integer

    Public ReadOnly Property PhysicalAddressVM() As AddressControlVM
        Get
            Return m_PhysicalAddressVM
        End Get
    End Property

    ''' <summary>
    ''' Setting it True stores preference ID 1. The validation runs before the ID changes, but that
    ''' validation only looks at the three flags. The setter raises no change notification for
    ''' IsCorporate itself; the only notification is the "CommunicationPreference" one raised by
    ''' Validate.
    ''' </summary>
    Public Property IsCorporate() As Boolean
        Get
            Return m_IsCorporate
        End Get
        Set(ByVal value As Boolean)
            m_IsCorporate = value
            Validate("CommunicationPreference")
            If (value = True) Then
                m_CommunicationPreferenceID = 1
            End If
            PageIsDirty = True

        End Set
    End Property

    ''' <summary>
    ''' Same pattern as IsCorporate, but a True value stores preference ID 2.
    ''' </summary>
    Public Property IsVendor() As Boolean
        Get
            Return m_Isvendor
        End Get
        Set(ByVal value As Boolean)
            m_Isvendor = value
            Validate("CommunicationPreference")
            If (value = True) Then
                m_CommunicationPreferenceID = 2
            End If
            PageIsDirty = True

        End Set
    End Property

    ''' <summary>
    ''' Same pattern as IsCorporate, but a True value stores preference ID 3.
    ''' </summary>
    Public Property IsBoth() As Boolean
        Get
            Return m_IsBoth
        End Get
        Set(ByVal value As Boolean)
            m_IsBoth = value
            Validate("CommunicationPreference")
            If (value = True) Then
                m_CommunicationPreferenceID = 3
            End If
            PageIsDirty = True

        End Set
    End Property

    ''' <summary>
    ''' Decides whether the mailing address is edited on its own or copied from the physical address
    ''' at save time.
    ''' </summary>
    Public Property IsMailingAddressDifferent() As Boolean
        Get
            Return (m_IsMailingAddressDifferent)
        End Get
        Set(ByVal value As Boolean)
            m_IsMailingAddressDifferent = value

            ' Whenever the flag becomes False, the mailing sub-view-model is replaced by a blank
            ' one built from a Nothing address. It is then re-subscribed to the print-label event.
            ' This branch is also what creates the mailing view model when an existing record has
            ' no mailing address.
            If (Not IsMailingAddressDifferent) Then
                m_MailingAddressVM = New AddressControlVM(CType(Nothing, TormeVo.Model.Address), AddressType.Mailing, _
                                                          True)
                RemoveHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                AddHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                RaisePropertyChanged("MailingAddressVM")
            End If

            ' This line dereferences m_MailingAddressVM, so the view model must already exist when
            ' the flag is set True. Validation of the mailing address is switched on only while it
            ' is a separate address.
            m_MailingAddressVM.IsValidationActive = m_IsMailingAddressDifferent

            PageIsDirty = True
            RaisePropertyChanged("IsMailingAddressDifferent")
        End Set

    End Property

    Public Property OfficePhoneID As Integer?

    ''' <summary>
    ''' Required, and checked with the US phone-number format validator. On save it becomes the
    ''' Number of the model's office Phone.
    ''' </summary>
    Public Property OfficePhone() As String
        Get
            Return (m_OfficePhone)
        End Get
        Set(ByVal value As String)
            m_OfficePhone = value
            Validate("OfficePhone")
            PageIsDirty = True
            RaisePropertyChanged("OfficePhone")
        End Set
    End Property

    Public Property OfficeFaxID As Integer?

    ''' <summary>
    ''' Optional, but a value that is not blank must pass the US phone-number format check.
    ''' </summary>
    Public Property OfficeFax() As String
        Get
            Return (m_OfficeFax)
        End Get
        Set(ByVal value As String)
            m_OfficeFax = value
            Validate("OfficeFax")
            PageIsDirty = True
            RaisePropertyChanged("OfficeFax")
        End Set
    End Property

    ''' <summary>
    ''' Validate trims the stored value in place, so the getter returns the trimmed text without a
    ''' separate notification for that change.
    ''' </summary>
    Public Property OfficeEmailAddress() As String
        Get
            Return (m_OfficeEmailAddress)
        End Get
        Set(ByVal value As String)
            m_OfficeEmailAddress = value
            Validate("OfficeEmailAddress")
            PageIsDirty = True
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Private m_VendorContactPerson As VendorContactPerson
    ''' <summary>
    ''' The contact view model that the contact popup is currently bound to, whether it is being
    ''' added or edited.
    ''' </summary>
    Public Property VendorContactPerson() As VendorContactPerson
        Get
            Return (m_VendorContactPerson)
        End Get
        Set(value As VendorContactPerson)
            m_VendorContactPerson = value
            RaisePropertyChanged("VendorContactPerson")
        End Set

    End Property

    Public Property CorporateBankingInformation() As Tormevo.Model.CorporateBankInfo
        Get
            Return (m_CorporateBank)
        End Get
        Set(value As Tormevo.Model.CorporateBankInfo)
            m_CorporateBank = value
            RaisePropertyChanged("CorporateBankingInformation")
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and is replaced by InitializeProperties and again after each save.
    ''' InitializeProperties writes the field directly, so loading does not mark the page dirty, but
    ''' assignments through the property do.
    ''' </summary>
    Private m_VendorContactPersonList As ObservableCollection(Of VendorContactPerson) = New ObservableCollection(Of VendorContactPerson)
    Public Property VendorContactPersonList() As ObservableCollection(Of VendorContactPerson)
        Get
            Return (m_VendorContactPersonList)
        End Get
        Set(value As ObservableCollection(Of VendorContactPerson))
            m_VendorContactPersonList = value
            PageIsDirty = True

            RaisePropertyChanged("VendorContactPersonList")
        End Set
    End Property

    Private m_SelectedContact As VendorContactPerson
    Public Property SelectedContact As VendorContactPerson
        Get
            Return m_SelectedContact
        End Get
        Set(ByVal value As VendorContactPerson)
            m_SelectedContact = value
            ' Raises both names so that bindings to IsContactSelected refresh whenever the
            ' selection changes.
            RaisePropertyChanged("SelectedContact", "IsContactSelected")
        End Set
    End Property
    Public ReadOnly Property IsContactSelected As Boolean
        Get
            Return m_SelectedContact IsNot Nothing
        End Get
    End Property

#End Region

    Private m_VendorParentOwner As VendorParentOwner
    ''' <summary>
    ''' The owner view model that the owner popup is currently bound to, set by OnAddOwner and
    ''' OnEditVendorOwner.
    ''' </summary>
    Public Property VendorParentOwner() As VendorParentOwner
        Get
            Return (m_VendorParentOwner)
        End Get
        Set(ByVal value As VendorParentOwner)
            m_VendorParentOwner = value
            RaisePropertyChanged("VendorParentOwner")
        End Set

    End Property

    ''' <summary>
    ''' Owner rows shown in the view. TotalPercentOwned is recomputed from them on load and after a
    ''' removal.
    ''' </summary>
    Private m_VendorParentOwnerList As ObservableCollection(Of VendorParentOwner) = New ObservableCollection(Of VendorParentOwner)
    Public Property VendorParentOwnerList() As ObservableCollection(Of VendorParentOwner)
        Get
            Return (m_VendorParentOwnerList)
        End Get
        Set(ByVal value As ObservableCollection(Of VendorParentOwner))
            m_VendorParentOwnerList = value
            RaisePropertyChanged("VendorParentOwnerList")
        End Set
    End Property

    Private m_SelectedOwner As VendorParentOwner
    Public Property SelectedOwner As VendorParentOwner
        Get
            Return m_SelectedOwner
        End Get
        Set(ByVal value As VendorParentOwner)
            m_SelectedOwner = value
            ' Raises IsOwnerSelected as well, so that bindings to it refresh along with the
            ' selection.
            RaisePropertyChanged("SelectedOwner", "IsOwnerSelected")
        End Set
    End Property
    Public ReadOnly Property IsOwnerSelected As Boolean
        Get
            Return m_SelectedOwner IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The vendor this screen was opened from, or Nothing. It decides the header visibility, which
    ''' vendor is refreshed after a save, and where navigation goes.
    ''' </summary>
    Private m_Vendor As Vendor


    Private m_TotalPercentOwned As String
    ''' <summary>
    ''' A display string made from the summed PercentOwned of the owner rows plus a percent sign.
    ''' For example, owners at 40 and 35 give "75%", and a new record starts at "0%".
    ''' </summary>
    Public Property TotalPercentOwned As String
        Get
            Return m_TotalPercentOwned
        End Get
        Set(value As String)
            m_TotalPercentOwned = value
            RaisePropertyChanged("TotalPercentOwned")
        End Set
    End Property

    Private m_PrintLabelsPopup As PrintLabels

    ''' <summary>
    ''' The label-printing popup that the print handlers create. Each print action replaces it with
    ''' a new instance.
    ''' </summary>
    Public Property PrintLabels() As PrintLabels
        Get
            Return m_PrintLabelsPopup
        End Get
        Set(ByVal value As PrintLabels)
            m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

#Region "Constructors"
    ''' <summary>
    ''' Chains to the vendor overload with Nothing, so the header is hidden and OnCancel navigates
    ''' back instead of opening the vendor application.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub
    ''' <summary>
    ''' Starts from a new, unsaved model whose ID is 0, so InitializeProperties takes its "new
    ''' record" branch.
    ''' </summary>
    Public Sub New(ByVal Vendor As Vendor)
        Me.New(New TormeVo.Model.VendorParent(), Vendor)
    End Sub

    Public Sub New(ByVal VendorParent As TormeVo.Model.VendorParent, ByVal Vendor As Vendor)
        MyBase.New()

        ' Both fields must be set before InitializeProperties runs, because it reads the model and
        ' its setters call Validate. PageIsDirty is reset last because those setters mark the page
        ' dirty while the record loads.
        m_Vendor = Vendor
        m_VendorParent = VendorParent
        ListenforErrorChanges = True
        InitializeProperties()
        ' For example, a vendor with ID 0 or no vendor at all gives True, so the vendor header is
        ' hidden.
        DoNotShowVendorHeader = m_Vendor Is Nothing OrElse Not m_Vendor.ID > 0
        PageIsDirty = False

        HelpLink = Help.Vendor_Parent
    End Sub

#End Region

#Region "Command Props"
    ''' <summary>
    ''' Each read of the property builds a new RelayCommand. Save and Cancel have no can-execute
    ''' condition.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Public ReadOnly Property AddContactCommand As System.Windows.Input.ICommand
        Get
            ' Enabled only when SecurityManager grants update access for permission code 20061.
            ' Editing a contact uses HasAccess with the same code.
            Return New RelayCommand(AddressOf OnAddContact, (Function() SecurityManager.HasUpdateAccess(20061, True)))
        End Get
    End Property

    Public ReadOnly Property AddOwnerCommand As System.Windows.Input.ICommand
        Get
            ' Gated by update access on code 20062. The bank-info and owner-edit commands check
            ' plain access on the same code.
            Return New RelayCommand(AddressOf OnAddOwner, (Function() SecurityManager.HasUpdateAccess(20062, True)))
        End Get
    End Property


    Public ReadOnly Property RemoveOwnerCommand As System.Windows.Input.ICommand
        Get
            ' Owner and contact removal are disabled only by PageIsReadOnly; no permission code is
            ' checked.
            Return New RelayCommand(AddressOf OnRemoveOwner, Function(f) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property RemoveContactCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveContact, Function(f) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property EditContactCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEditContact, (Function() SecurityManager.HasAccess(20061, True)))
        End Get
    End Property

    Public ReadOnly Property AddBankInfoCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf ShowCorporateBankingPopup, (Function() SecurityManager.HasAccess(20062, True)))
        End Get
    End Property

    Public ReadOnly Property EditVendorOwnerCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEditVendorOwner, (Function() SecurityManager.HasAccess(20062, True)))
        End Get
    End Property

    ''' <summary>
    ''' Builds the audit panel only for records that have been saved. It resolves the creator and
    ''' last modifier user names from their app-user IDs through AppUser.GetUser.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        If m_VendorParent.ID > 0 Then
            Dim auditDetails As AuditDetails = New AuditDetails
            auditDetails.CreatedDate = m_VendorParent.CreatedDate
            auditDetails.CreatedByUser = Tormevo.Model.AppUser.GetUser(m_VendorParent.CreatedByAppUserID).UserName

            auditDetails.LastModifiedDate = m_VendorParent.LastModifiedDate
            auditDetails.LastModifiedByUser = Tormevo.Model.AppUser.GetUser(m_VendorParent.LastModifiedByAppUserID).
                UserName

            AuditDetailsVM = auditDetails
        End If

    End Sub


#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Fills every presentation field from m_VendorParent, with one branch for a new record (ID 0)
    ''' and one for a loaded record. Both branches end by hooking the print-label events, and they
    ''' need both address view models to exist by that point.
    ''' </summary>
    Private Sub InitializeProperties()
        InitializeAuditDetails()

        If m_VendorParent.ID = 0 Then
            ' For a new record, both address view models wrap blank addresses. Setting
            ' IsMailingAddressDifferent to False on the next lines replaces the mailing one at
            ' once with another blank view model.
            m_PhysicalAddressVM = New AddressControlVM(New TormeVo.Model.Address, AddressType.Physical, True)

            m_MailingAddressVM = New AddressControlVM(New TormeVo.Model.Address, AddressType.Mailing, True)
            IsMailingAddressDifferent = False
            TotalPercentOwned = "0%"
            m_VendorContactPersonList = New ObservableCollection _
                (Of VendorContactPerson)

            m_VendorParentOwnerList = New ObservableCollection _
                (Of VendorParentOwner)

        Else
            ' For a loaded record, the physical view model wraps the model's own PhysicalAddress.
            ' The mailing view model is built here only when a mailing address exists; otherwise
            ' it is created by the flag assignment that follows.
            m_PhysicalAddressVM = New AddressControlVM(m_VendorParent.PhysicalAddress, AddressType.Physical, True)

            If m_VendorParent.MailingAddress IsNot Nothing Then
                m_MailingAddressVM = New AddressControlVM(m_VendorParent.MailingAddress, AddressType.Mailing, True)
            End If

            ' This must come after the mailing view model is built above. A True value
            ' dereferences that view model in the setter, and a False value is what creates it.
            IsMailingAddressDifferent = (m_VendorParent.MailingAddress IsNot Nothing)

            ' Copies the loaded addresses into the temporary address fields; the mailing address
            ' is copied only when it is separate.
            TormeVo.Model.Address _
        .CopyObject(m_VendorParent.PhysicalAddress, m_TempPhysicalAddress)

            If IsMailingAddressDifferent Then
                TormeVo.Model.Address _
            .CopyObject(m_VendorParent.MailingAddress, m_TempMailingAddress)

            End If


            ' Wraps each model contact and owner in a view model that is given Me as its parent.
            m_VendorContactPersonList = New ObservableCollection(Of VendorContactPerson)(m_VendorParent.VendorContactPersons.ConvertAll(
                Of VendorContactPerson)(Function(vc) New VendorContactPerson(vc, Me)))

            m_VendorParentOwnerList = New ObservableCollection(Of VendorParentOwner)(m_VendorParent.VendorParentOwners.ConvertAll(
                Of VendorParentOwner)(Function(vp) New VendorParentOwner(Me, vp)))

            ' Sums PercentOwned across the owners to produce the display total, for example 50 +
            ' 25 becoming "75%".
            Dim iResult As Integer = 0
            For Each Owner As VendorParentOwner In VendorParentOwnerList
                iResult += Owner.PercentOwned
            Next
            TotalPercentOwned = iResult.ToString + "%"

            ' These go through the setters, so each value is validated as it loads. The
            ' duplicate-name check in Validate is skipped here because the ID is greater than 0.
            CorporateName = m_VendorParent.Name
            TaxID = m_VendorParent.FederalTaxId
            MailingAddressID = m_VendorParent.MailingAddressID
            PhysicalAddressID = m_VendorParent.PhysicalAddressID

            '2016-11-02 added three radio buttons
            IsVendor = False
            IsCorporate = False
            IsBoth = False

            ' All three flags have just been cleared, and now exactly one is set from the stored
            ' preference ID. An ID outside 1–3 leaves them all False, so the
            ' CommunicationPreference check reports an error. This line dereferences
            ' CommunicationPreference, so the loaded model must have one.
            Select Case m_VendorParent.CommunicationPreference.ID
                Case 1
                    IsCorporate = True
                Case 2
                    IsVendor = True
                Case 3
                    IsBoth = True
            End Select


            ' The phone and fax numbers are read from their Phone objects only when the matching
            ' ID is present.
            OfficePhoneID = m_VendorParent.OfficePhoneID
            If m_VendorParent.OfficePhoneID IsNot Nothing Then
                OfficePhone = m_VendorParent.OfficePhone.Number
            End If

            OfficeFaxID = m_VendorParent.OfficeFaxNumberID
            If m_VendorParent.OfficeFaxNumberID IsNot Nothing Then
                OfficeFax = m_VendorParent.OfficeFax.Number
            End If


            OfficeEmailAddress = m_VendorParent.OfficeEmailAddress
        End If

        ' Removing the handler before adding it keeps each address view model subscribed only once
        ' to its print-label event.
        RemoveHandler PhysicalAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintPhysicalAddress
        AddHandler PhysicalAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintPhysicalAddress

        RemoveHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
    End Sub

    ''' <summary>
    ''' Saves only when pre-save validation passes. After a successful save it refreshes the lists
    ''' from the saved model, posts a message and navigates; otherwise it shows the error summary
    ''' and keeps the page dirty.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Existing errors are cleared first, so IsValid reflects only the checks run by
        ' CheckPreSaveValidation.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        Dim loadedParent As Model.VendorParent
        If IsValid Then
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            PageIsDirty = False

            loadedParent = m_VendorParent
            ' For an existing record, a fresh model is built and only the listed scalar fields,
            ' phone, fax and addresses are carried over from the loaded object. Its contact and
            ' owner collections are then filled from the current list rows further down.
            If m_VendorParent.ID > 0 Then
                m_VendorParent = New Model.VendorParent()
                m_VendorParent.ID = loadedParent.ID
                m_VendorParent.OfficePhone = loadedParent.OfficePhone
                m_VendorParent.OfficePhoneID = loadedParent.OfficePhoneID
                m_VendorParent.OfficeFax = loadedParent.OfficeFax
                m_VendorParent.OfficeFaxNumberID = loadedParent.OfficeFaxNumberID
                m_VendorParent.MailingAddress = loadedParent.MailingAddress
                m_VendorParent.MailingAddressID = loadedParent.MailingAddressID
                m_VendorParent.PhysicalAddress = loadedParent.PhysicalAddress
                m_VendorParent.PhysicalAddressID = loadedParent.PhysicalAddressID
                m_VendorParent.Name = loadedParent.Name
                m_VendorParent.FederalTaxId = loadedParent.FederalTaxId
                m_VendorParent.OfficeEmailAddress = loadedParent.OfficeEmailAddress
                m_VendorParent.CommunicationPreferenceID = loadedParent.CommunicationPreferenceID
                m_VendorParent.IsApproved = loadedParent.IsApproved
            Else
                ' A parent created from this screen is saved as already approved.
                m_VendorParent.IsApproved = True
            End If

            ' An office Phone is created with the Office type when none exists. Its Number is
            ' always overwritten with the current text.
            If (m_VendorParent.OfficePhone Is Nothing) Then
                m_VendorParent.OfficePhone = New Model.Phone
                m_VendorParent.OfficePhone.PhoneTypeID = PhoneType.Office
                m_VendorParent.OfficePhone.IsDoNotCall = False
                m_VendorParent.OfficePhone.IsAutoDial = False
            End If
            m_VendorParent.OfficePhone.Number = m_OfficePhone

            ' Only a Nothing fax value drops the fax. An empty string still keeps or creates a fax
            ' Phone, with an empty number.
            If m_OfficeFax IsNot Nothing Then
                If (m_VendorParent.OfficeFax Is Nothing) Then
                    m_VendorParent.OfficeFax = New Model.Phone
                    m_VendorParent.OfficeFax.PhoneTypeID = PhoneType.Fax
                    m_VendorParent.OfficeFax.IsDoNotCall = False
                    m_VendorParent.OfficeFax.IsAutoDial = False
                End If
                m_VendorParent.OfficeFax.Number = m_OfficeFax

            Else
                m_VendorParent.OfficeFax = Nothing

            End If

            m_VendorParent.Name = m_CorporateName
            m_VendorParent.FederalTaxId = m_TaxID

            ' The physical address is rebuilt field by field from the physical address view model,
            ' creating a blank Address first when the model has none.
            If (m_VendorParent.PhysicalAddress Is Nothing) Then _
                m_VendorParent.PhysicalAddress = _
                    New Model.Address


            m_VendorParent.PhysicalAddress.StreetAddress1 = m_PhysicalAddressVM.Address.StreetAddress1
            m_VendorParent.PhysicalAddress.StreetAddress2 = m_PhysicalAddressVM.Address.StreetAddress2
            m_VendorParent.PhysicalAddress.ZipCode = m_PhysicalAddressVM.Address.ZipCode
            m_VendorParent.PhysicalAddress.State = m_PhysicalAddressVM.Address.State
            m_VendorParent.PhysicalAddress.City = m_PhysicalAddressVM.Address.City
            m_VendorParent.PhysicalAddress.County = m_PhysicalAddressVM.Address.County

            m_VendorParent.OfficeEmailAddress = m_OfficeEmailAddress
            m_VendorParent.CommunicationPreferenceID = m_CommunicationPreferenceID

            ' A mailing address is always saved. When it is not marked as different, its fields
            ' are copied from the physical address that was just filled in; otherwise they come
            ' from the mailing view model.
            If (m_VendorParent.MailingAddress Is Nothing) Then _
                m_VendorParent.MailingAddress = _
                    New Model.Address

            If Not m_IsMailingAddressDifferent Then
                m_VendorParent.MailingAddress.StreetAddress1 = m_VendorParent.PhysicalAddress.StreetAddress1
                m_VendorParent.MailingAddress.StreetAddress2 = m_VendorParent.PhysicalAddress.StreetAddress2
                m_VendorParent.MailingAddress.ZipCode = m_VendorParent.PhysicalAddress.ZipCode
                m_VendorParent.MailingAddress.State = m_VendorParent.PhysicalAddress.State
                m_VendorParent.MailingAddress.City = m_VendorParent.PhysicalAddress.City
                m_VendorParent.MailingAddress.County = m_VendorParent.PhysicalAddress.County

            Else
                m_VendorParent.MailingAddress.StreetAddress1 = m_MailingAddressVM.Address.StreetAddress1
                m_VendorParent.MailingAddress.StreetAddress2 = m_MailingAddressVM.Address.StreetAddress2
                m_VendorParent.MailingAddress.ZipCode = m_MailingAddressVM.Address.ZipCode
                m_VendorParent.MailingAddress.State = m_MailingAddressVM.Address.State
                m_VendorParent.MailingAddress.City = m_MailingAddressVM.Address.City
                m_VendorParent.MailingAddress.County = m_MailingAddressVM.Address.County
            End If

            ' Pushes the current contact and owner rows into the model's collections so they are
            ' included in Save.
            For Each vc As VendorContactPerson In VendorContactPersonList
                m_VendorParent.VendorContactPersons.Add(vc.VendorContactPersonModel)

            Next

            For Each VendorParentOwner As VendorParentOwner In VendorParentOwnerList
                m_VendorParent.VendorParentOwners.Add(VendorParentOwner.VendorParentOwnerModel)
            Next

            ' Save returns the stored parent, which replaces the working model. The lists rebuilt
            ' below come from this returned object.
            m_VendorParent = m_VendorParent.Save()

            Dim modelVendorParentOwner As Model.VendorParentOwner
            Dim vmVendorParentOwner As VendorParentOwner
            ' Owner rows are rebuilt from the saved models. Each owner must have a Person, a Phone
            ' and a ResidentialAddress, because their members are read without a null check.
            VendorParentOwnerList = New ObservableCollection(Of VendorParentOwner)
            For Each modelVendorParentOwner In m_VendorParent.VendorParentOwners
                vmVendorParentOwner = New VendorParentOwner(Me)

                vmVendorParentOwner.VendorParentOwnerModel = (modelVendorParentOwner)
                vmVendorParentOwner.FirstName = modelVendorParentOwner.Person.FirstName
                vmVendorParentOwner.LastName = modelVendorParentOwner.Person.LastName
                vmVendorParentOwner.PercentOwned = modelVendorParentOwner.PercentOwned
                vmVendorParentOwner.Phone = modelVendorParentOwner.Phone.Number
                Tormevo.Model.Address.CopyObject(modelVendorParentOwner.ResidentialAddress,
                                               vmVendorParentOwner.ResidentialAddress.Address)

                VendorParentOwnerList.Add(vmVendorParentOwner)
            Next

            Dim modelVendorContactPerson As Model.VendorContactPerson
            Dim vmVendorContactPerson As VendorContactPerson
            ' Contact rows are rebuilt the same way, with IsPrimary copied into IsPrimaryContact.
            ' The property setters used here mark the page dirty, which is why PageIsDirty is
            ' reset to False after the loops.
            VendorContactPersonList = New ObservableCollection(Of VendorContactPerson)
            For Each modelVendorContactPerson In m_VendorParent.VendorContactPersons
                vmVendorContactPerson = New VendorContactPerson(Me)

                vmVendorContactPerson.VendorContactPersonModel = (modelVendorContactPerson)
                vmVendorContactPerson.Phone = modelVendorContactPerson.Phone.Number
                vmVendorContactPerson.FirstName = modelVendorContactPerson.Person.FirstName
                vmVendorContactPerson.LastName = modelVendorContactPerson.Person.LastName
                vmVendorContactPerson.Title = modelVendorContactPerson.Title
                vmVendorContactPerson.EmailAddress = modelVendorContactPerson.Person.EmailAddress
                If (modelVendorContactPerson.IsPrimary) _
                Then
                    vmVendorContactPerson.IsPrimaryContact = True
                Else
                    vmVendorContactPerson.IsPrimaryContact = False
                End If
                VendorContactPersonList.Add(vmVendorContactPerson)
            Next

            PostStatusMessage(StringTable.VendorParent.InformationalMessages.SaveSuccess)
            PageIsDirty = False

            ' Reloads the vendor's list of parents, including unapproved ones, and selects the
            ' parent just saved before handing the vendor back to navigation.
            If m_Vendor IsNot Nothing Then
                m_Vendor.VendorParents = TormeVo.Model.VendorParent.GetVendorParentAllWithUnapproved.ToList
                m_Vendor.SelectedVendorParent = m_VendorParent.ID
            End If
            NavigateToVendorApplication()

        Else
            ' On failure, the error summary is shown and the page stays dirty, so the unsaved
            ' edits are still flagged.
            IsValidationErrorSummaryVisible = True
            PageIsDirty = True
            PostStatusMessage(StringTable.VendorParent.InformationalMessages.SaveFail)
        End If

    End Sub

    ''' <summary>
    ''' Publishes the reloaded vendor as current when it has an ID, then navigates to the vendor
    ''' application with m_Vendor as its view model. With no m_Vendor it navigates back instead.
    ''' </summary>
    Private Sub NavigateToVendorApplication()
        Dim vendorService As Events.VendorServicesNavigateEvent

        If m_Vendor Is Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
            Exit Sub
        End If

        If (m_Vendor.ID > 0) Then
            Dim vendor As TormeVo.Model.Vendor = TormeVo.Model.Vendor.GetVendor(m_Vendor.ID)
            EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(vendor)
        End If

        vendorService = EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)()
        vendorService.Publish(New Events.NavMgrNavigationPayload With {.View = "VendorApplication", .ViewModel = m_Vendor})

    End Sub


    ''' <summary>
    ''' Clears the old errors for one property name, reruns the checks for that name and then raises
    ''' a change for it. The "MailingAddressVM" branch returns early and skips that final
    ''' notification.
    ''' </summary>
    Private Sub Validate(propertyName As String)

        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "CorporateName") Then



            ' A blank name is reported as required. Otherwise a name longer than 50 characters
            ' gets the length error; for example, 51 characters fail.
            If m_CorporateName Is Nothing OrElse String.IsNullOrWhiteSpace(m_CorporateName) Then
                AddValidationError(propertyName, StringTable.VendorParent.ValidationErrorMessages.CorporateName,
                                   MessageType.Erratum)
            ElseIf m_CorporateName IsNot Nothing Then
                'Verifying CorporateName is not over the Length limit.
                If (m_CorporateName.Length > 50) Then
                    AddValidationError(propertyName, StringTable.VendorParent.ValidationErrorMessages.LengthMax, MessageType.Erratum)
                End If

                'Checking for duplicate parent names
                If (m_VendorParent.ID = 0) Then
                    Dim vendorParents As List(Of Model.VendorParent)
                    vendorParents = TormeVo.Model.DataServicesFactory.GetVendorDataservice().GetVendorParentAll()
                    For Each vp As Model.VendorParent In vendorParents
                        If vp.Name.ToLower().Equals(m_CorporateName.ToLower()) Then
                            AddValidationError(propertyName, StringTable.VendorParent.ValidationErrorMessages.NameExists, MessageType.Erratum)
                        End If

                    Next

                End If

            End If

        ElseIf String.Equals(propertyName, "TaxID") Then

            ' A blank tax ID is reported as required. Otherwise anything over 20 characters gets
            ' the length error.
            If (m_TaxID Is Nothing OrElse String.IsNullOrWhiteSpace(m_TaxID)) Then

                AddValidationError(propertyName, StringTable.VendorParent.ValidationErrorMessages.CorporateTaxID,
                                   MessageType.Erratum)

            ElseIf (m_TaxID.Length > 20) Then
                AddValidationError(propertyName, StringTable.VendorParent.ValidationErrorMessages.LengthMax, MessageType.Erratum)
            End If


        ElseIf String.Equals(propertyName, "PhysicalAddressVM") Then
            ' Switches on the sub-view-model's own validation and copies its errors under the
            ' "PhysicalAddressVM" key.
            If m_PhysicalAddressVM IsNot Nothing Then
                m_PhysicalAddressVM.IsValidationActive = True

                If Not PhysicalAddressVM.IsValid Then
                    For Each err1 As Tuple(Of String, MessageType) In PhysicalAddressVM.ValidationErrors
                        AddValidationError("PhysicalAddressVM", err1.Item1, err1.Item2)
                    Next
                End If
            End If

        ElseIf String.Equals(propertyName, "MailingAddressVM") Then
            If m_MailingAddressVM IsNot Nothing Then
                m_MailingAddressVM.IsValidationActive = True


                If Not MailingAddressVM.IsValid Then
                    For Each err1 As Tuple(Of String, MessageType) In MailingAddressVM.ValidationErrors
                        AddValidationError("MailingAddressVM", err1.Item1, err1.Item2)
                    Next
                End If
            End If
            Return
        ElseIf String.Equals(propertyName, "OfficePhone") Then

            ' The office phone is required, and a value that is present must pass
            ' Formatting.US.ValidatePhoneNumber.
            If String.IsNullOrWhiteSpace(m_OfficePhone) Then
                AddValidationError(propertyName, StringTable.ValidationErrorMessages.PhoneNumber.Required, MessageType.Erratum)
            Else
                If Not Formatting.US.ValidatePhoneNumber(m_OfficePhone) Then
                    AddValidationError("OfficePhone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, _
                                       MessageType.Erratum)
                End If
            End If

        ElseIf String.Equals(propertyName, "OfficeFax") Then

            ' A blank fax raises no error; only a value that is present has its format checked.
            If Not String.IsNullOrWhiteSpace(m_OfficeFax) Then

                If Not Formatting.US.ValidatePhoneNumber(m_OfficeFax) Then
                    AddValidationError("OfficeFax", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFaxFormat, _
                                       MessageType.Erratum)
                End If
            End If

        ElseIf String.Equals(propertyName, "OfficeEmailAddress") Then
            ' A Nothing email is skipped. Any other value is trimmed and then checked with
            ' Formatting.US.ValidateEmail.
            If m_OfficeEmailAddress IsNot Nothing Then

                m_OfficeEmailAddress = m_OfficeEmailAddress.Trim()

                If Not Formatting.US.ValidateEmail(m_OfficeEmailAddress) Then
                    AddValidationError("OfficeEmailAddress", StringTable.ValidationErrorMessages.Email.InvalidFormat, _
                                       MessageType.Erratum)
                End If
            End If

        ElseIf String.Equals(propertyName, "CommunicationPreference") Then

            ' Fails only when none of the three communication flags is set.
            If Not m_IsCorporate AndAlso Not m_Isvendor AndAlso Not m_IsBoth Then
                AddValidationError("CommunicationPreference",
                                   StringTable.VendorParent.ValidationErrorMessages.CommPreference,
                                   MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "VendorContacts") Then

            ' Requires exactly one primary contact. A count of 0 reports NoPrimaryContact and a
            ' count of 2 or more reports MoreThanOnePrimaryContact.
            If IsPrimaryCount = 0 Then
                AddValidationError("VendorContacts", StringTable.Vendor.ValidationErrorMessages.NoPrimaryContact, MessageType.Erratum)
            ElseIf IsPrimaryCount > 1 Then
                AddValidationError("VendorContacts", StringTable.Vendor.ValidationErrorMessages.MoreThanOnePrimaryContact, MessageType.Erratum)
            End If
        End If

        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Validates each field that has not been validated yet and runs the pre-save checks of both
    ''' address view models. The primary-contact rule is always checked, whatever has run before.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("CorporateName") Then
            Validate("CorporateName")
        End If

        If Not HasBeenValidated("TaxID") Then
            Validate("TaxID")
        End If

        If Not HasBeenValidated("OfficePhone") Then
            Validate("OfficePhone")
        End If
        If Not HasBeenValidated("OfficeFax") Then
            Validate("OfficeFax")
        End If
        If Not HasBeenValidated("OfficeEmailAddress") Then
            Validate("OfficeEmailAddress")
        End If


        If Not HasBeenValidated("CommunicationPreference") Then
            Validate("CommunicationPreference")
        End If
        PhysicalAddressVM.CheckPreSaveValidation()
        MailingAddressVM.CheckPreSaveValidation()

        Validate("VendorContacts")

    End Sub

    ''' <summary>
    ''' Combines the base errors with those of both address view models, so anything reading this
    ''' property also sees the address errors.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get

            Dim retValue As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            retValue = retValue.Concat(PhysicalAddressVM.ValidationErrors)
            retValue = retValue.Concat(MailingAddressVM.ValidationErrors)


            Return retValue

        End Get
    End Property

    ''' <summary>
    ''' Leaves without saving; it does not revert edits made to the model or the lists.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        NavigateToVendorApplication()
    End Sub


    ''' <summary>
    ''' Counts the contact rows marked primary; a Nothing list counts as 0.
    ''' </summary>
    Public ReadOnly Property IsPrimaryCount As Integer
        Get
            If Not m_VendorContactPersonList Is Nothing Then
                Return m_VendorContactPersonList.Where(Function(x) x.IsPrimaryContact = True).Count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' A throwaway contact view model supplies a model marked IsNew, which is then wrapped in a
    ''' view model parented to Me. Both popup events are hooked on that new instance. The primary
    ''' checkbox is enabled only when no primary contact exists yet, so a count of 1 disables it.
    ''' </summary>
    Private Sub OnAddContact(ByVal NavigateTo As Object)
        Dim _vendorContactPerson As New VendorContactPerson
        _vendorContactPerson.VendorContactPersonModel.IsNew = True
        VendorContactPerson = New VendorContactPerson(_vendorContactPerson.VendorContactPersonModel, Me)
        AddHandler VendorContactPerson.SaveButtonPressed, AddressOf OnContactPopupClosed
        AddHandler VendorContactPerson.CancelButtonPressed, AddressOf OnCancelContactPopup
        VendorContactPerson.IsPrimaryContactEnabled = CBool(IIf((IsPrimaryCount > 0), False, True))
        VendorContactPerson.PageIsDirty = False
        VendorContactPerson.AppPermissionCode = AppPermissionEnum.vendor_parent_add_contact

        m_VendorContactPerson.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Only raises "VendorContacts"; it does not rerun the primary-contact validation.
    ''' </summary>
    Private Sub OnCancelContactPopup()

        RaisePropertyChanged("VendorContacts")
    End Sub

    ''' <summary>
    ''' Replaces the matching list row with the popup's view model at the same index. Existing
    ''' contacts are matched by PersonID and new ones by TempIDForNew. No row is appended when
    ''' nothing matches, and the primary-contact rule is rechecked afterwards.
    ''' </summary>
    Private Sub OnContactPopupClosed()
        If m_VendorContactPerson.VendorContactPersonModel IsNot Nothing Then
            If m_VendorContactPerson.VendorContactPersonModel.IsNew = False Then
                Dim FoundItem = VendorContactPersonList.Where(Function(x) x.PersonID = m_VendorContactPerson.VendorContactPersonModel.PersonID).FirstOrDefault
                If FoundItem IsNot Nothing Then
                    Dim location As Integer = VendorContactPersonList.IndexOf(FoundItem)
                    VendorContactPersonList(location) = m_VendorContactPerson
                End If
            Else
                Dim FoundItem = VendorContactPersonList.Where(Function(x) x.tempIDForNew = m_VendorContactPerson.VendorContactPersonModel.TempIDForNew).FirstOrDefault
                If FoundItem IsNot Nothing Then
                    Dim location As Integer = VendorContactPersonList.IndexOf(FoundItem)
                    VendorContactPersonList(location) = m_VendorContactPerson
                End If
            End If
        End If
        Validate("VendorContacts")
    End Sub

    Private WithEvents popupPage As CorporateBankingInformation
    ''' <summary>
    ''' Opens a banking popup over the current model, shows it and publishes it through
    ''' PopupSelectedCorporateBank so the view can bind to it.
    ''' </summary>
    Private Sub ShowCorporateBankingPopup(ByVal NavigateTo As Object)
        popupPage = New CorporateBankingInformation(m_VendorParent)
        RemoveHandler popupPage.BankCancelButtonPressed, AddressOf OnCancelCorporateBank
        AddHandler popupPage.BankCancelButtonPressed, AddressOf OnCancelCorporateBank
        RemoveHandler popupPage.BankSaveButtonPressed, AddressOf OnSaveCorporateBank
        AddHandler popupPage.BankSaveButtonPressed, AddressOf OnSaveCorporateBank
        RemoveHandler popupPage.BankDeleteButtonPressed, AddressOf OnDeleteCorporateBank
        AddHandler popupPage.BankDeleteButtonPressed, AddressOf OnDeleteCorporateBank
        popupPage.ShowPopup = True
        PopupSelectedCorporateBank = popupPage
        RaisePropertyChanged("ShowCorporateBankingPopup")
    End Sub

    Private Sub OnCancelCorporateBank() Handles popupPage.BankCancelButtonPressed
        ' Discards the popup's bank info, hides the popup and reassigns the property so a change
        ' is raised.
        m_CorporateBank = Nothing
        popupPage.ShowPopup = False
        PopupSelectedCorporateBank = popupPage
    End Sub

    Private Sub OnDeleteCorporateBank() Handles popupPage.BankDeleteButtonPressed
        ' Deletes the popup's bank record by ID straight away through the model layer. It then
        ' sets the whole CorporateBankInfoes list on the working model to Nothing.
        m_CorporateBank = popupPage.CorporateBankInfo
        Model.CorporateBankInfo.DeleteCorporateBankInfo(m_CorporateBank.ID)
        m_VendorParent.CorporateBankInfoes = Nothing
        popupPage.ShowPopup = False
        PopupSelectedCorporateBank = popupPage
    End Sub

    Private Sub OnSaveCorporateBank() Handles popupPage.BankSaveButtonPressed
        ' Appends the popup's bank info to the model, creating the list when it is Nothing. It is
        ' then saved along with the model the next time OnSave runs.
        m_CorporateBank = popupPage.CorporateBankInfo
        If m_VendorParent.CorporateBankInfoes Is Nothing Then
            m_VendorParent.CorporateBankInfoes = New List(Of Model.CorporateBankInfo)
        End If
        m_VendorParent.CorporateBankInfoes.Add(m_CorporateBank)
        popupPage.ShowPopup = False
        PopupSelectedCorporateBank = popupPage
    End Sub

    ''' <summary>
    ''' The setter raises the change even when the same popup instance is assigned again, which is
    ''' how the handlers above refresh the view.
    ''' </summary>
    Public Property PopupSelectedCorporateBank() As CorporateBankingInformation
        Get
            Return (m_CorporateBankPopup)
        End Get
        Set(value As CorporateBankingInformation)

            m_CorporateBankPopup = value


            RaisePropertyChanged("PopupSelectedCorporateBank")
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Marks the owner popup as an add and gives it a new owner view model parented to Me. Address
    ''' validation starts switched off.
    ''' </summary>
    Private Sub OnAddOwner(ByVal NavigateTo As Object)
        m_IsNew = True
        VendorParentOwner = New VendorParentOwner(Me)
        m_VendorParentOwner.ResidentialAddress.IsValidationActive = False
        m_VendorParentOwner.ShowPopup = True
    End Sub


    ''' <summary>
    ''' Binds the popup to the selected row itself and snapshots its values into the Temp*
    ''' properties. The primary checkbox stays enabled for the current primary, and is disabled for
    ''' the others when exactly one primary already exists.
    ''' </summary>
    Private Sub OnEditContact(ByVal NavigateTo As Object)
        VendorContactPerson = SelectedContact
        VendorContactPerson.TempFirstName = SelectedContact.FirstName
        VendorContactPerson.TempLastName = SelectedContact.LastName
        VendorContactPerson.TempTitle = SelectedContact.Title
        VendorContactPerson.TempEmailAddress = SelectedContact.EmailAddress
        VendorContactPerson.TempPhone = SelectedContact.Phone
        VendorContactPerson.TempIsPrimary = SelectedContact.IsPrimaryContact
        If VendorContactPerson.IsPrimaryContact Then
            VendorContactPerson.IsPrimaryContactEnabled = True
        Else
            If IsPrimaryCount = 1 Then
                VendorContactPerson.IsPrimaryContactEnabled = False
            End If
        End If


        VendorContactPerson.PageIsDirty = False
        MessageBoxVM = New MessageBoxVM
        VendorContactPerson.MessageBoxVM = MessageBoxVM
        VendorContactPerson.AppPermissionCode = AppPermissionEnum.vendor_parent_edit_contact
        VendorContactPerson.ShowPopup = True

    End Sub
    ''' <summary>
    ''' Loads the owner's residential address on demand, then binds the popup to the selected owner.
    ''' The current address and fields are snapshotted into the Temp* properties, and the address
    ''' editor's read-only state is set to match the owner's.
    ''' </summary>
    Private Sub OnEditVendorOwner(ByVal NavigateTo As Object)
        If (SelectedOwner.ResidentialAddress Is Nothing) Then
            SelectedOwner.GetResidentialAddress()
        End If

        VendorParentOwner = New VendorParentOwner(Me)
        VendorParentOwner = SelectedOwner
        TormeVo.Model.Address.CopyObject(VendorParentOwner.ResidentialAddress.Address, VendorParentOwner.TempResidentialAddress.Address)

        VendorParentOwner.ResidentialAddress.IsValidationActive = False
        VendorParentOwner.TempFirstName = SelectedOwner.FirstName
        VendorParentOwner.TempLastName = SelectedOwner.LastName
        VendorParentOwner.TempPhone = SelectedOwner.Phone
        VendorParentOwner.TempPercentOwned = SelectedOwner.PercentOwned
        VendorParentOwner.TempTotalPercentOwned = SelectedOwner.TotalPercentOwned
        m_IsNew = False
        VendorParentOwner.AppPermissionCode = AppPermissionEnum.vendor_parent_edit_owner
        VendorParentOwner.ResidentialAddress.PageIsReadOnly = VendorParentOwner.PageIsReadOnly
        VendorParentOwner.ShowPopup = True
    End Sub
    ''' <summary>
    ''' Asks for confirmation and passes SelectedOwner as the message box parameter. The removal
    ''' itself happens in OnMessageBoxOkcancel.
    ''' </summary>
    Private Sub OnRemoveOwner(ByVal NavigateTo As Object)
        ShowMessageBox(StringTable.VendorParent.PromptMessages.DeleteParentOwnerConfirmation, "Remove Vendor Parent Owner",
                    MessageBoxButton.OkCancel, MessageBoxImage.Information, SelectedOwner, AddressOf OnMessageBoxOkcancel, _
                   False, False)
    End Sub

    ''' <summary>
    ''' Acts on SelectedOwner as it is when the box closes. An owner created today is deleted
    ''' outright; an older one is deactivated by setting IsActive to False and updating it. The row
    ''' is then removed and the total recomputed, so removing a 40 from 60 + 40 leaves "60%".
    ''' </summary>
    Public Sub OnMessageBoxOkcancel(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Not Param.PassedParameter Is Nothing Then
            If Param.Result = MessageBoxResult.Ok Then

                ' Both sides are parsed as dates, so only the calendar day matters; the time of
                ' creation does not.
                If Date.Parse(SelectedOwner.CreatedDate) = Date.Parse(Model.TormevoDate.Today.Date) Then
                    m_VendorParent.DeleteVendorParentOwner(SelectedOwner.VendorParentOwnerModel)
                Else
                    SelectedOwner.VendorParentOwnerModel.IsActive = False
                    m_VendorParent.InsertOrUpdateVendorParentOwner(SelectedOwner.VendorParentOwnerModel)
                End If

                m_VendorParentOwnerList.Remove(SelectedOwner)

                'Recalculate total amount of owned
                Dim iResult As Integer = 0
                For Each Owner As VendorParentOwner In VendorParentOwnerList
                    iResult += Owner.PercentOwned
                Next
                TotalPercentOwned = iResult.ToString + "%"
            End If
        End If

    End Sub

    Private Sub OnRemoveContact(ByVal NavigateTo As Object)
        ShowMessageBox(StringTable.VendorParent.PromptMessages.DeleteParentContactConfirmation, "Remove Vendor Parent Contact",
                    MessageBoxButton.OkCancel, MessageBoxImage.Information, SelectedContact,
                    AddressOf OnMessageBoxRemoveContact, _
                   False, False)
    End Sub

    ''' <summary>
    ''' Deletes the selected contact through the model immediately and then drops its row. The
    ''' primary-contact rule is not rechecked here.
    ''' </summary>
    Public Sub OnMessageBoxRemoveContact(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param IsNot Nothing Then
            If Param.Result = MessageBoxResult.Ok Then
                m_VendorParent.DeleteVendorContact(SelectedContact.VendorContactPersonModel)
                m_VendorContactPersonList.Remove(SelectedContact)

            End If
        End If

    End Sub

    ''' <summary>
    ''' A label can be printed only when the corporate name and the mailing address are both valid.
    ''' A label is added only when StreetAddress1 has text; otherwise the popup opens with an empty
    ''' list.
    ''' </summary>
    Protected Sub OnPrintMailingAddress(ByVal Parameter As TormeVo.Model.Address)
        Dim ready As Boolean = True
        Validate("CorporateName")
        If HasError("CorporateName") Then ready = False
        If Not MailingAddressVM.IsValid Then ready = False

        If ready Then
            Dim lblList As New List(Of MailingLabel)

            If MailingAddressVM.Address.StreetAddress1.Length > 0 Then
                lblList.Add(New MailingLabel With {.MailingAddress = MailingAddressVM.Address,
                                                 .Name = CorporateName,
                                                 .ContactTitle = String.Empty
                                                 })
            End If

            PrintLabels = New PrintLabels(lblList)
            PrintLabels.ShowPopup = True
            ' The handler is attached to the newly created popup, so each print action subscribes
            ' once.
            AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    ''' <summary>
    ''' Same flow as OnPrintMailingAddress, but it uses the physical address view model.
    ''' </summary>
    Protected Sub OnPrintPhysicalAddress(ByVal Parameter As TormeVo.Model.Address)
        Dim ready As Boolean = True
        Validate("CorporateName")
        If HasError("CorporateName") Then ready = False
        If Not PhysicalAddressVM.IsValid Then ready = False

        If ready Then
            Dim lblList As New List(Of MailingLabel)

            If PhysicalAddressVM.Address.StreetAddress1.Length > 0 Then
                lblList.Add(New MailingLabel With {.MailingAddress = PhysicalAddressVM.Address,
                                                 .Name = CorporateName,
                                                 .ContactTitle = String.Empty
                                                 })
            End If

            PrintLabels = New PrintLabels(lblList)
            PrintLabels.ShowPopup = True
            AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub
    ''' <summary>
    ''' Runs when the print popup's button is pressed and only posts a status message.
    ''' </summary>
    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub

    ''' <summary>
    ''' True when there is no vendor or its ID is not positive, as set in the constructor.
    ''' </summary>
    Public Property DoNotShowVendorHeader As Boolean Implements IOverrideShowVendorHeader.DoNotShowVendorHeader


    ''' <summary>
    ''' The phone types (Phone.PhoneTypeID) of the corporation's office telephone and fax: an office
    ''' telephone is type 2 and a fax type 5, as the outreach organization screens store them.
    ''' </summary>
    Private Enum PhoneType
        Office = 2
        Fax = 5
    End Enum
End Class
