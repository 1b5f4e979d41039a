' Backs a WPF screen for one vendor. It wraps a Tormevo.Model.Vendor and the VendorAuthorization
' being edited, and exposes the vendor's fields, lookups, contacts, owners, suppliers and hours to
' bindings. Most setters store into a backing field, set PageIsDirty, and add or clear validation
' errors through the base class. Some setters then raise PropertyChanged, and some also write
' other properties. For example, OwnershipType drives FedIDRequired, VendorParentVisible and
' FederalTaxID, and VendorParent drives FederalTaxID, CorporateOwners and VendorParentApproved.
' Each parameterized constructor runs the parameterless one first, then fills fields directly from
' a pre-screen or from a saved model.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Input
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework.Formatting
Imports Tormevo.Framework.Security
Imports Tormevo.Framework.Validation
Imports Tormevo.Model


Partial Public Class Vendor

    Inherits ViewModelBase
    Implements ISavable, IOverrideShowVendorHeader

#Region "Private Variables"

    ''' <summary>
    ''' Numeric status read by IsVendorEnabled. Only the values 0, 1 and 3 enable editing.
    ''' </summary>
    Private m_VendorStatus As Integer
    ''' <summary>
    ''' Authorization under edit. Both parameterized constructors set it, and the
    ''' VendorAuthorization property reads and writes it.
    ''' </summary>
    Private m_VendorAuthorizationToModify As Tormevo.Model.VendorAuthorization
    Private m_ID As Integer
    Private m_Name As String
    Private m_SNAPID As String
    Private m_FederalTaxID As String
    Private m_StateTaxID As String
    Private m_VendorParents As List(Of Model.VendorParent)
    Private m_IsMailingAddressDifferent As Boolean
    Private m_VendorSortField As String
    Private m_TempPhysicalAddressVM As Address
    Private m_TempMailingAddressVM As Address
    Private m_PhysicalAddressVM As AddressControlVM
    Private m_PhysicalStateID As Integer
    Private m_MailingAddress As AddressControlVM
    Private m_Phone As String
    Private m_PhoneID As Integer
    Private m_Fax As String
    Private m_FaxID As Integer
    Private m_LocalAgencies As List(Of LocalAgency)
    Private m_VendorParentVisible As Boolean
    Private m_SelectedVendorParentName As String
    Private m_SelectedLocalAgency As LocalAgency
    ''' <summary>
    ''' Set by the first assignment to SelectedLocalAgency so that m_OriginalLocalAgencyID is
    ''' captured only once.
    ''' </summary>
    Private m_IsOriginalLocalAgencySet As Boolean
    ''' <summary>
    ''' Local agency ID from the first SelectedLocalAgency assignment. It stays null if that first
    ''' value was Nothing.
    ''' </summary>
    Private m_OriginalLocalAgencyID As Integer?
    ''' <summary>
    ''' Its ParentVM is filled in lazily by the VendorOperations getter.
    ''' </summary>
    Private m_VendorOperations As VendorOperations
    Private m_StoreTypes As List(Of Lookup.VendorStoreType)
    Private m_StoreType As Lookup.VendorStoreType
    Private m_SlotOverrideAvailable As Boolean
    Private m_GeographicArea As Model.GeographicArea
    Private m_TotalSlots As String
    Private m_SlotStatus As String
    Private m_SlotOverride As Boolean
    Private m_SlotOverrideChecked As Boolean
    Private m_Availability As String
    Private m_OwnershipTypes As List(Of Lookup.VendorOwnershipType)
    Private m_OwnershipType As Lookup.VendorOwnershipType
    Private m_TwentyFourHours As Boolean
    Private m_TwentyFourHoursEnabled As Boolean
    Private m_SundayHoursOfOperation As VendorHoursOfOperation
    Private m_MondayHoursOfOperation As VendorHoursOfOperation
    Private m_TuesdayHoursOfOperation As VendorHoursOfOperation
    Private m_WednesdayHoursOfOperation As VendorHoursOfOperation
    Private m_ThursdayHoursOfOperation As VendorHoursOfOperation
    Private m_FridayHoursOfOperation As VendorHoursOfOperation
    Private m_SaturdayHoursOfOperation As VendorHoursOfOperation
    Private m_VendorContactVM As VendorContactPerson
    Private m_VendorOwnerVM As VendorOwner
    Private m_VendorContacts As ObservableCollection(Of VendorContactPerson)
    Private m_SelectedContact As VendorContactPerson
    Private m_UpdatedVendorContacts As ObservableCollection(Of VendorContactPerson)
    Private m_VendorOwners As ObservableCollection(Of VendorOwner)
    Private m_InActiveVendorOwners As ObservableCollection(Of VendorOwner)
    Private m_SelectedOwner As VendorOwner
    ''' <summary>
    ''' Model behind the screen. AuditDetailsVM reads its ID to decide whether to build audit
    ''' details.
    ''' </summary>
    Private m_VendorModel As Tormevo.Model.Vendor
    Private m_VendorContactsModel As List(Of Tormevo.Model.VendorContactPerson)
    Private m_VendorOwnersModel As List(Of Tormevo.Model.VendorOwner)
    Private m_VendorToVendorOwnersModel As List(Of VendorToVendorOwner)
    Private m_VendorOperationModel As Tormevo.Model.VendorOperation
    Private m_VendorOperationToStates As List(Of VendorOperationToState)
    Private m_VendorHoursOfOperations As List(Of HoursOfOperation)
    Private m_IsActual As Boolean
    Private m_IsProjected As Boolean
    Private m_IsActualVisible As Boolean
    Private m_IsProjectedVisible As Boolean
    Private m_IsActualEnabled As Boolean
    Private m_TotalPercentOwned As String
    Private m_IsNew As Boolean
    Private m_VendorPreScreen As VendorPreScreen
    Private m_FormulaSuppliers As ObservableCollection(Of FormulaSupplierVM)
    Private m_SelectedFormulaSupplier As FormulaSupplierVM
    Private m_SelectedFormulaSupplierID As Integer?
    Private m_FormulaSupplierPopup As FormulaSupplier
    Private m_GrocerySuppliers As ObservableCollection(Of GrocerySupplierVM)
    Private m_SelectedGrocerySupplier As GrocerySupplierVM
    Private m_SelectedGrocerySupplierID As Integer?
    Private m_GrocerySupplierPopup As GrocerySupplier
    Private m_AuthorizedStates As AuthorizedStates
    Private m_AuthorizedStatesVisible As Boolean
    Private m_ExistingCorporationsPopup As VendorExistingCorporationsPopup
    Private m_DoNotContact As Boolean
    Private m_FedIDRequired As Boolean
    Private m_IsSnapIDRequired As Boolean
    Private m_IsVendorOwnerRequired As Boolean
    Private m_VendorParentApproved As Boolean
    Private m_AuditDetailsVM As AuditDetails
    Private m_CorpAddEditFlag As Boolean
    Private m_PrintLabelsPopup As PrintLabels
    Private m_IsAuthorized As Boolean
    Private m_OldAssessmentAnswers As List(Of AssessmentAnswer)
    Private m_VendorDuplicateOwnerFoundVM As VendorDuplicateOwnerFound
    Private m_FoodPermitNumber As String
    Private m_VendorWICID As String
    ''' <summary>
    ''' Visibility of the free-text area shown when the selected formula supplier is "Other Source".
    ''' </summary>
    Private m_IsOtherFormula As Visibility
    ''' <summary>
    ''' Visibility of the free-text area shown when the selected grocery supplier is "Other Source".
    ''' </summary>
    Private m_IsOtherGrocerySource As Visibility
    Private m_IsUnderCorporateOwnership As Boolean
    Private m_VendorParent As Model.VendorParent
    Private m_IsOwnershipTypeEnabled As Boolean
    Private m_CorporateOwners As ObservableCollection(Of VendorParentOwner)
    Private m_QuestionList As QuestionFlowDocumentReader
    Private m_Probationable As Boolean
    Private m_FirstProbationSent As Boolean
    Private m_SecondProbationSent As Boolean
    Private m_IsSaving As Boolean
    Private m_ThreadedCommentsVM As ThreadedComments

#End Region

#Region "Public Properties"


#Region "Codegen Replaced Properties"

    ''' <summary>
    ''' Plain auto-properties with no change notification. Checking SlotOverrideChecked sets
    ''' SlotOverrideRequired to False and SlotOverrideAuthorized to True.
    ''' </summary>
    Public Property SlotOverrideRequired As Boolean
    Public Property SlotOverrideAuthorized As Boolean

    ''' <summary>
    ''' Raises no PropertyChanged, so bindings see a new value only when they re-read it.
    ''' </summary>
    Public Property IsAuthorized As Boolean
        Set(value As Boolean)
            m_IsAuthorized = value
        End Set
        Get
            Return m_IsAuthorized
        End Get
    End Property

    Public Property SlotOverrideAvailable As Boolean
        Set(value As Boolean)
            m_SlotOverrideAvailable = value
            RaisePropertyChanged("SlotOverrideAvailable")
        End Set
        Get
            Return m_SlotOverrideAvailable
        End Get
    End Property

    Public Property Availability As String
        Set(value As String)
            m_Availability = value
            RaisePropertyChanged("Availability")
        End Set
        Get
            Return m_Availability
        End Get

    End Property

    Public Property TotalSlots As String
        Set(value As String)
            m_TotalSlots = value
            RaisePropertyChanged("TotalSlots")
        End Set
        Get
            Return m_TotalSlots
        End Get

    End Property

    ''' <summary>
    ''' Reads the system-wide configuration on every get. It raises no notification if the
    ''' configuration changes.
    ''' </summary>
    Public ReadOnly Property VendorSlotUsageActive As Boolean
        Get
            Return SystemConfiguration.Current.VendorSlotUsage
        End Get
    End Property


    ''' <summary>
    ''' Maps the stored status to editability: 0, 1 and 3 give True, and any other number gives
    ''' False. IsMailingAddressDifferent and IsOwnershipTypeEnabled gate their getters on it. The
    ''' VendorStatus setter raises no notification for this property.
    ''' </summary>
    Public ReadOnly Property IsVendorEnabled As Boolean
        Get
            Select Case m_VendorStatus
                Case 0, 1, 3
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Property IsSnapIDRequired As Boolean
        Get
            Return m_IsSnapIDRequired
        End Get
        Set(value As Boolean)
            m_IsSnapIDRequired = value
            RaisePropertyChanged("IsSnapIDRequired")
        End Set
    End Property
    Public Property IsVendorOwnerRequired As Boolean

        Get
            Return m_IsVendorOwnerRequired
        End Get
        Set(value As Boolean)
            m_IsVendorOwnerRequired = value
            RaisePropertyChanged("IsVendorOwnerRequired")
        End Set

    End Property

    ''' <summary>
    ''' The getter ANDs the stored flag with VendorParentVisible. With the picker hidden, this
    ''' property and VendorParentNotApproved are both False whatever the flag holds. The setter
    ''' raises both names because they derive from the same field.
    ''' </summary>
    Public Property VendorParentApproved As Boolean
        Get
            Return VendorParentVisible AndAlso m_VendorParentApproved
        End Get
        Set(value As Boolean)
            m_VendorParentApproved = value
            RaisePropertyChanged("VendorParentApproved")
            RaisePropertyChanged("VendorParentNotApproved")
        End Set
    End Property

    Public ReadOnly Property VendorParentNotApproved As Boolean
        Get
            ' Example: with VendorParentVisible True and the flag False, this returns True and
            ' VendorParentApproved returns False.
            Return VendorParentVisible AndAlso (Not m_VendorParentApproved)
        End Get
    End Property

    Public Property PrintLabels As PrintLabels
        Get
            Return m_PrintLabelsPopup
        End Get
        Set(value As PrintLabels)
            m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

    ''' <summary>
    ''' True exactly when EBT is enabled in the system configuration. The Phone setter uses it to
    ''' decide whether an empty number is an error.
    ''' </summary>
    Public ReadOnly Property IsVendorPhoneNumberRequired As Boolean
        Get
            If Tormevo.Model.SystemConfiguration.Current.IsEBTEnabled Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds audit details on first read, and only when the model has a nonzero ID. While the ID
    ''' is 0 the getter keeps returning Nothing.
    ''' </summary>
    Public ReadOnly Property AuditDetailsVM As AuditDetails
        Get
            'Adding Lazy load for Audit.
            If m_AuditDetailsVM Is Nothing And m_VendorModel.ID <> 0 Then
                InitializeAuditDetails()
            End If
            Return m_AuditDetailsVM
        End Get
    End Property

    ''' <summary>
    ''' Held as a string, so any formatting of the percentage happens wherever the value is
    ''' assigned.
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

    ''' <summary>
    ''' Lets the vendor shell leave out the vendor header for this screen; this class never sets it.
    ''' </summary>
    Public Property DoNotShowVendorHeader As Boolean Implements IOverrideShowVendorHeader.DoNotShowVendorHeader

    Public ReadOnly Property IsNew As Boolean
        Get
            Return m_IsNew
        End Get
    End Property

    ''' <summary>
    ''' The setter raises no PropertyChanged, so bindings to this property are not refreshed when
    ''' the model is swapped.
    ''' </summary>
    Public Property VendorModel() As Tormevo.Model.Vendor
        Get
            Return m_VendorModel
        End Get
        Set(value As Tormevo.Model.Vendor)
            m_VendorModel = value
        End Set
    End Property

    ''' <summary>
    ''' Plain store with no notification. IsVendorEnabled reads the field directly.
    ''' </summary>
    Public Property VendorStatus As Integer
        Get
            Return m_VendorStatus
        End Get
        Set(value As Integer)
            m_VendorStatus = value
        End Set
    End Property

    Public Property VendorAuthorization As Tormevo.Model.VendorAuthorization
        Set(value As Tormevo.Model.VendorAuthorization)
            m_VendorAuthorizationToModify = value
        End Set
        Get
            Return m_VendorAuthorizationToModify
        End Get
    End Property


    Public Property VendorContactVM As VendorContactPerson
        Get
            Return m_VendorContactVM
        End Get
        Set(value As VendorContactPerson)
            ' Raises the title as well, so a popup header bound to VendorContactTitle refreshes
            ' together with the contact.
            m_VendorContactVM = value
            RaisePropertyChanged("VendorContactVM", "VendorContactTitle")
        End Set
    End Property

    Public ReadOnly Property VendorContactTitle As String
        Get
            Return "Vendor Contact"
        End Get
    End Property

    Public Property VendorOwnerVM As VendorOwner
        Get
            Return m_VendorOwnerVM
        End Get
        Set(value As VendorOwner)
            ' Also raises VendorOwnerTitle, matching the contact popup pattern above.
            m_VendorOwnerVM = value
            RaisePropertyChanged("VendorOwnerVM", "VendorOwnerTitle")
        End Set
    End Property

    Public ReadOnly Property VendorOwnerTitle As String
        Get
            Return "Vendor Owner"
        End Get
    End Property

    Public Property VendorDuplicateOwnerFoundVM As VendorDuplicateOwnerFound
        Get
            Return m_VendorDuplicateOwnerFoundVM
        End Get
        Set(value As VendorDuplicateOwnerFound)
            m_VendorDuplicateOwnerFoundVM = value
            RaisePropertyChanged("VendorDuplicateOwnerFoundVM")
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property


    ''' <summary>
    ''' Validate("Name") runs the base-class rules for this property. No PropertyChanged is raised
    ''' here, so the UI relies on the binding's own update.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
            Validate("Name")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Validation is redone on every set. Old errors are cleared, then a missing value gets an
    ''' error unless the store type is named "Pharmacy". Example: StoreType "Pharmacy" with SNAPID
    ''' "" gives no error, while any other store type with "" records the SNAPID error. Changing
    ''' StoreType later does not rerun this check.
    ''' </summary>
    Public Property SNAPID() As String
        Get
            Return m_SNAPID
        End Get
        Set(value As String)
            m_SNAPID = value
            PageIsDirty = True

            ClearValidationErrors("SNAPID")
            ' VB's Len returns 0 for Nothing, so both Nothing and "" count as missing here.
            If IsNothing(SNAPID) = True Or Len(SNAPID) = 0 Then
                If (StoreType IsNot Nothing) AndAlso (StoreType.Name = "Pharmacy") Then
                    'Its OK to have an empty SnapID
                Else
                    AddValidationError("SNAPID", StringTable.Vendor.ValidationErrorMessages.SNAPID, MessageType.Erratum)
                End If
            End If
            RaisePropertyChanged("SNAPID")
        End Set
    End Property

    ''' <summary>
    ''' No validation happens here. The VendorParent and OwnershipType setters overwrite this value
    ''' when the parent or ownership type changes.
    ''' </summary>
    Public Property FederalTaxID() As String
        Get
            Return m_FederalTaxID
        End Get
        Set(value As String)
            m_FederalTaxID = value
            PageIsDirty = True
            RaisePropertyChanged("FederalTaxID")
        End Set
    End Property

    Public Property StateTaxID() As String
        Get
            Return m_StateTaxID
        End Get
        Set(value As String)
            m_StateTaxID = value
            PageIsDirty = True
        End Set
    End Property

    Public Property FoodPermitNumber As String
        Get
            Return m_FoodPermitNumber
        End Get
        Set(value As String)
            m_FoodPermitNumber = value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other ID fields, setting this leaves PageIsDirty untouched and raises no
    ''' notification.
    ''' </summary>
    Public Property VendorWICID As String
        Get
            Return m_VendorWICID
        End Get
        Set(value As String)
            m_VendorWICID = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list on each read, keeping only the approved parents from the full list loaded
    ''' in the constructor.
    ''' </summary>
    Public ReadOnly Property VendorParentsFiltered As List(Of Model.VendorParent)
        Get
            Return m_VendorParents.Where(Function(x) x.IsApproved = True).ToList()
        End Get
    End Property

    Public Property VendorParents() As List(Of Model.VendorParent)
        Get
            Return m_VendorParents
        End Get
        Set(value As List(Of Model.VendorParent))
            m_VendorParents = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a popup counts as a page change even before anything in it is edited.
    ''' </summary>
    Public Property FormulaSupplierPopup As FormulaSupplier
        Get
            Return m_FormulaSupplierPopup
        End Get
        Set(value As FormulaSupplier)
            m_FormulaSupplierPopup = value
            PageIsDirty = True
        End Set
    End Property

    Public Property FormulaSuppliers() As ObservableCollection(Of FormulaSupplierVM)
        Get
            Return m_FormulaSuppliers
        End Get
        Set(value As ObservableCollection(Of FormulaSupplierVM))
            m_FormulaSuppliers = value
            RaisePropertyChanged("FormulaSuppliers")
        End Set
    End Property

    ''' <summary>
    ''' The comparison with "Other Source" is exact and case-sensitive. Any other supplier, or
    ''' Nothing, collapses the free-text area. The supplier's previous validation errors are cleared
    ''' on every selection.
    ''' </summary>
    Public Property SelectedFormulaSupplier As FormulaSupplierVM
        Get
            Return m_SelectedFormulaSupplier
        End Get
        Set(value As FormulaSupplierVM)
            m_SelectedFormulaSupplier = value
            If m_SelectedFormulaSupplier IsNot Nothing AndAlso m_SelectedFormulaSupplier.DisplayName = "Other Source" Then
                IsOtherFormula = Visibility.Visible
            Else
                IsOtherFormula = Visibility.Collapsed
            End If
            PageIsDirty = True
            ClearValidationErrors("SelectedFormulaSupplier")
            RaisePropertyChanged("SelectedFormulaSupplier")
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of SelectedFormulaSupplier. Setting one does not update the other, and
    ''' this setter raises no notification.
    ''' </summary>
    Public Property SelectedFormulaSupplierID As Integer?
        Get
            Return m_SelectedFormulaSupplierID
        End Get
        Set(value As Integer?)
            m_SelectedFormulaSupplierID = value
        End Set
    End Property

    Public Property IsOtherFormula As Visibility
        Get
            Return m_IsOtherFormula
        End Get
        Set(value As Visibility)
            m_IsOtherFormula = value
            RaisePropertyChanged("IsOtherFormula")

        End Set
    End Property

    Public Property GrocerySupplierPopup As GrocerySupplier
        Get
            Return m_GrocerySupplierPopup
        End Get
        Set(value As GrocerySupplier)
            m_GrocerySupplierPopup = value
            PageIsDirty = True
        End Set
    End Property

    Public Property GrocerySuppliers() As ObservableCollection(Of GrocerySupplierVM)
        Get
            Return m_GrocerySuppliers
        End Get
        Set(value As ObservableCollection(Of GrocerySupplierVM))
            m_GrocerySuppliers = value
            RaisePropertyChanged("GrocerySuppliers")
        End Set
    End Property

    Public Property SelectedGrocerySupplier As GrocerySupplierVM
        Get
            Return m_SelectedGrocerySupplier
        End Get
        Set(value As GrocerySupplierVM)
            m_SelectedGrocerySupplier = value
            If m_SelectedGrocerySupplier IsNot Nothing AndAlso m_SelectedGrocerySupplier.DisplayName = "Other Source" Then
                IsOtherGrocerySource = Visibility.Visible
            Else
                IsOtherGrocerySource = Visibility.Collapsed
            End If
            PageIsDirty = True
            ClearValidationErrors("SelectedGrocerySupplier")
            RaisePropertyChanged("SelectedGrocerySupplier")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the formula ID, this setter clears its validation errors and raises PropertyChanged.
    ''' </summary>
    Public Property SelectedGrocerySupplierID As Integer?
        Get
            Return m_SelectedGrocerySupplierID
        End Get
        Set(value As Integer?)
            m_SelectedGrocerySupplierID = value
            ClearValidationErrors("SelectedGrocerySupplierID")
            RaisePropertyChanged("SelectedGrocerySupplierID")
        End Set
    End Property

    Public Property IsOtherGrocerySource As Visibility
        Get
            Return m_IsOtherGrocerySource
        End Get
        Set(value As Visibility)
            m_IsOtherGrocerySource = value
            RaisePropertyChanged("IsOtherGrocerySource")

        End Set
    End Property
    ''' <summary>
    ''' The getter reports False for a disabled vendor whatever was stored. Unchecking clears the
    ''' mailing address's validation errors so that hidden fields do not keep failing.
    ''' MailingAddress must therefore be set before this is turned off.
    ''' </summary>
    Public Property IsMailingAddressDifferent() As Boolean
        Get
            Return If(Me.IsVendorEnabled, m_IsMailingAddressDifferent, False)
        End Get
        Set(value As Boolean)
            m_IsMailingAddressDifferent = value

            If Not m_IsMailingAddressDifferent Then MailingAddress.ClearAllValidationErrors()

            ' MailingAddress is raised too, so its visibility and validation display refresh
            ' together with the checkbox.
            RaisePropertyChanged("IsMailingAddressDifferent", "MailingAddress")
        End Set
    End Property

    Public Property PhysicalAddressVM() As AddressControlVM
        Get
            Return m_PhysicalAddressVM
        End Get
        Set(value As AddressControlVM)
            m_PhysicalAddressVM = value
            RaisePropertyChanged("PhysicalAddressVM")
        End Set
    End Property

    ''' <summary>
    ''' An empty first street line yields "" even if city or zip are filled. Otherwise the second
    ''' line is joined with two spaces and the rest with ", ". Example: S1, S2, C, ST, Z gives "S1
    ''' S2, C, ST, Z". With S2 empty it gives "S1, C, ST, Z".
    ''' </summary>
    Public ReadOnly Property FullAddress() As String
        Get
            If String.IsNullOrEmpty(PhysicalAddressVM.StreetAddress1) Then
                Return String.Empty
            Else
                Return (m_PhysicalAddressVM.StreetAddress1 + IIf(String.IsNullOrEmpty(m_PhysicalAddressVM.StreetAddress2), "", "  " + m_PhysicalAddressVM.StreetAddress2).ToString + ", " + m_PhysicalAddressVM.City + ", " + m_PhysicalAddressVM.State.Abbreviation + ", " + m_PhysicalAddressVM.ZipCode)
            End If

        End Get
    End Property

    Public Property PhysicalStateID() As Integer
        Get
            Return m_PhysicalStateID
        End Get
        Set(value As Integer)
            m_PhysicalStateID = value
        End Set
    End Property

    Public Property MailingAddress() As AddressControlVM
        Get
            Return m_MailingAddress
        End Get
        Set(value As AddressControlVM)
            m_MailingAddress = value
            RaisePropertyChanged("MailingAddress")
        End Set
    End Property

    ''' <summary>
    ''' Errors are cleared first so that the previous value's errors do not survive. A non-empty
    ''' number is checked for format. An empty number is an error only when
    ''' IsVendorPhoneNumberRequired is True. Example: "" with EBT off records no error, and "" with
    ''' EBT on records the required error.
    ''' </summary>
    Public Property Phone() As String
        Get
            Return m_Phone
        End Get
        Set(value As String)
            ClearValidationErrors("Phone")
            m_Phone = value

            If Not String.IsNullOrEmpty(m_Phone) Then
                If Not US.ValidatePhoneNumber(value) Then AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
            Else
                If IsVendorPhoneNumberRequired Then
                    AddValidationError("Phone", StringTable.VendorApplication.ValidationErrorMessages.PhoneNumberIsRequired, MessageType.Erratum)
                End If
            End If

            RaisePropertyChanged("Phone")
            PageIsDirty = True
        End Set
    End Property

    Public Property PhoneID() As Integer
        Get
            Return m_PhoneID
        End Get
        Set(value As Integer)
            m_PhoneID = value
        End Set
    End Property

    ''' <summary>
    ''' Validate("Fax") applies the base-class rules before the page is marked dirty and bindings
    ''' are notified.
    ''' </summary>
    Public Property Fax() As String
        Get
            Return m_Fax
        End Get
        Set(value As String)
            m_Fax = value
            Validate("Fax")

            PageIsDirty = True
            RaisePropertyChanged("Fax")
        End Set
    End Property

    ''' <summary>
    ''' Marks the page dirty, unlike PhoneID.
    ''' </summary>
    Public Property FaxID() As Integer
        Get
            Return m_FaxID
        End Get
        Set(value As Integer)
            m_FaxID = value
            PageIsDirty = True
        End Set
    End Property

    Public Property LocalAgencies As List(Of LocalAgency)
        Get
            Return m_LocalAgencies
        End Get
        Set(value As List(Of LocalAgency))
            m_LocalAgencies = value
        End Set
    End Property

    Public Property GeographicArea As Model.GeographicArea
        Get
            Return m_GeographicArea
        End Get
        Set(value As Model.GeographicArea)
            m_GeographicArea = value
            RaisePropertyChanged("GeographicArea")
        End Set
    End Property

    Public Property SlotStatus As String
        Get
            Return m_SlotStatus
        End Get
        Set(value As String)
            m_SlotStatus = value
            RaisePropertyChanged("SlotStatus")
        End Set
    End Property

    Public Property SlotOverride As Boolean
        Get
            Return m_SlotOverride
        End Get
        Set(value As Boolean)
            m_SlotOverride = value
            RaisePropertyChanged("SlotOverride")
        End Set
    End Property

    ''' <summary>
    ''' Checking sets SlotOverrideRequired False and SlotOverrideAuthorized True. Unchecking leaves
    ''' both as they were, so a later uncheck does not restore the requirement.
    ''' </summary>
    Public Property SlotOverrideChecked As Boolean
        Get
            Return m_SlotOverrideChecked
        End Get
        Set(value As Boolean)
            m_SlotOverrideChecked = value
            If value = True Then
                SlotOverrideRequired = False
                SlotOverrideAuthorized = True
            End If
            RaisePropertyChanged("SlotOverrideChecked")
        End Set
    End Property

    Public Property VendorContacts As ObservableCollection(Of VendorContactPerson)
        Get
            Return m_VendorContacts
        End Get

        Set(value As ObservableCollection(Of VendorContactPerson))
            m_VendorContacts = value
            RaisePropertyChanged("VendorContacts")
        End Set
    End Property

    Public Property UpdatedVendorContacts As ObservableCollection(Of VendorContactPerson)
        Get
            Return m_UpdatedVendorContacts
        End Get
        Set(value As ObservableCollection(Of VendorContactPerson))
            m_UpdatedVendorContacts = value
            RaisePropertyChanged("UpdatedVendorContacts")
        End Set
    End Property

    Public Property SelectedContact As VendorContactPerson
        Get
            Return m_SelectedContact
        End Get
        Set(value As VendorContactPerson)
            m_SelectedContact = value
        End Set
    End Property


    Public Property VendorOwners As ObservableCollection(Of VendorOwner)
        Get
            Return m_VendorOwners
        End Get
        Set(value As ObservableCollection(Of VendorOwner))
            m_VendorOwners = value
            RaisePropertyChanged("VendorOwners")
        End Set
    End Property

    Public Property IsUnderCorporateOwnership As Boolean
        Get
            Return m_IsUnderCorporateOwnership
        End Get
        Set(value As Boolean)
            m_IsUnderCorporateOwnership = value
            RaisePropertyChanged("IsUnderCorporateOwnership")

        End Set
    End Property

    Public Property InActiveVendorOwners As ObservableCollection(Of VendorOwner)
        Get
            Return m_InActiveVendorOwners
        End Get
        Set(value As ObservableCollection(Of VendorOwner))
            m_InActiveVendorOwners = value
            RaisePropertyChanged("InActiveVendorOwners")
        End Set
    End Property

    Public Property SelectedOwner As VendorOwner
        Get
            Return m_SelectedOwner
        End Get
        Set(value As VendorOwner)
            m_SelectedOwner = value
        End Set
    End Property

    ''' <summary>
    ''' Only a positive ID that matches a loaded parent with a different ID replaces VendorParent.
    ''' Nothing, 0, negative or unknown IDs change nothing, so this property cannot clear the
    ''' parent. Example: with parent 5 current, setting 5 only raises the notification, and setting
    ''' 7 (loaded) switches the parent and its name. The getter always reflects VendorParent.
    ''' </summary>
    Public Property SelectedVendorParent As Integer?
        Set(value As Integer?)

            If (value.HasValue) AndAlso value.Value > 0 Then

                Dim corp = VendorParents.Where(Function(o) o.ID = value.Value).FirstOrDefault

                If corp IsNot Nothing AndAlso
                        (Me.VendorParent Is Nothing OrElse corp.ID <> Me.VendorParent.ID) Then

                    Me.VendorParent = corp
                    SelectedVendorParentName = Me.VendorParent.Name

                End If

            End If

            RaisePropertyChanged("SelectedVendorParent")

        End Set
        Get
            Return If(VendorParent Is Nothing, New Integer?(), VendorParent.ID)
        End Get
    End Property

    ''' <summary>
    ''' Compares by reference, so assigning the same object does nothing. An approved parent
    ''' supplies its federal tax ID and owners. An unapproved parent blanks the tax ID and sets
    ''' CorporateOwners to Nothing. Nothing blanks the tax ID and leaves an empty owner collection
    ''' but keeps SelectedVendorParentName.
    ''' </summary>
    Public Property VendorParent As Model.VendorParent
        Get
            Return m_VendorParent
        End Get
        Set(value As Model.VendorParent)
            If value IsNot m_VendorParent Then

                m_VendorParent = value

                If m_VendorParent IsNot Nothing Then

                    If m_VendorParent.IsApproved = True Then

                        FederalTaxID = m_VendorParent.FederalTaxId
                        ' The new ObservableCollection holds its own list of the parent's owners.
                        ' Adding or removing entries here leaves the parent's list unchanged,
                        ' though the owner objects are shared.
                        CorporateOwners = New ObservableCollection(Of VendorParentOwner)(m_VendorParent.VendorParentOwners)
                        VendorParentApproved = True

                    Else
                        FederalTaxID = String.Empty
                        CorporateOwners = Nothing
                        VendorParentApproved = False
                    End If
                    SelectedVendorParentName = m_VendorParent.Name
                Else
                    FederalTaxID = String.Empty
                    CorporateOwners = New ObservableCollection(Of VendorParentOwner)

                End If

                PageIsDirty = True
                RaisePropertyChanged("VendorParent")

            End If
        End Set
    End Property

    Public Property SelectedVendorParentName() As String
        Get
            Return m_SelectedVendorParentName
        End Get
        Set(value As String)
            m_SelectedVendorParentName = value
            RaisePropertyChanged("SelectedVendorParentName")
        End Set
    End Property

    ''' <summary>
    ''' Gated on IsVendorEnabled like IsMailingAddressDifferent, so a disabled vendor always reports
    ''' False.
    ''' </summary>
    Public Property IsOwnershipTypeEnabled As Boolean
        Get
            Return If(Me.IsVendorEnabled, m_IsOwnershipTypeEnabled, False)
        End Get
        Set(value As Boolean)
            m_IsOwnershipTypeEnabled = value
            RaisePropertyChanged("IsOwnershipTypeEnabled")
        End Set
    End Property

    Public Property CorporateOwners As ObservableCollection(Of VendorParentOwner)
        Get
            Return m_CorporateOwners
        End Get
        Set(value As ObservableCollection(Of VendorParentOwner))
            m_CorporateOwners = value
            RaisePropertyChanged("CorporateOwners")
        End Set
    End Property

    ''' <summary>
    ''' The first assignment, even Nothing, fixes the original agency ID. Later assignments change
    ''' only the selection. Example: setting agency 12 and then 15 leaves the original ID at 12. The
    ''' pre-screen constructor writes the field directly, so no original is captured there.
    ''' </summary>
    Public Property SelectedLocalAgency() As LocalAgency
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As LocalAgency)
            m_SelectedLocalAgency = value
            ClearValidationErrors("SelectedLocalAgency")
            RaisePropertyChanged("SelectedLocalAgency")
            If Not m_IsOriginalLocalAgencySet Then
                If value IsNot Nothing Then
                    m_OriginalLocalAgencyID = value.ID
                End If
                m_IsOriginalLocalAgencySet = True

            End If
            PageIsDirty = True
        End Set
    End Property

    Public Property VendorParentVisible() As Boolean
        Get
            Return m_VendorParentVisible
        End Get
        Set(value As Boolean)
            m_VendorParentVisible = value
            RaisePropertyChanged("VendorParentVisible")
        End Set
    End Property

    ''' <summary>
    ''' The getter attaches this view model as ParentVM on first read after it is missing. A value
    ''' set through the setter gets its ParentVM on the next read.
    ''' </summary>
    Public Property VendorOperations() As VendorOperations
        Get
            If m_VendorOperations.ParentVM Is Nothing Then m_VendorOperations.ParentVM = Me
            Return m_VendorOperations
        End Get
        Set(value As VendorOperations)
            m_VendorOperations = value
            RaisePropertyChanged("VendorOperations")
            PageIsDirty = True
        End Set
    End Property

    Public Property StoreTypes As List(Of Lookup.VendorStoreType)
        Get
            Return m_StoreTypes
        End Get
        Set(value As List(Of Lookup.VendorStoreType))
            m_StoreTypes = value
        End Set
    End Property

    ''' <summary>
    ''' A store type is required: Nothing records "Store Type is missing.". OnStoreTypeChanged runs
    ''' before bindings hear of the change. The SNAPID error is not re-evaluated here.
    ''' </summary>
    Public Property StoreType() As Lookup.VendorStoreType
        Get
            Return m_StoreType
        End Get
        Set(value As Lookup.VendorStoreType)
            m_StoreType = value
            PageIsDirty = True
            ClearValidationErrors("StoreType")
            If m_StoreType Is Nothing Then AddValidationError("StoreType", "Store Type is missing.", MessageType.Erratum)

            OnStoreTypeChanged()
            RaisePropertyChanged("StoreType")
        End Set
    End Property

    Public Property VendorSortField() As String
        Get
            Return m_VendorSortField
        End Get
        Set(value As String)
            m_VendorSortField = value
            RaisePropertyChanged("VendorSortField")
        End Set
    End Property
    ''' <summary>
    ''' Reads the configuration's ownership types on each get, keeping only active ones in a new
    ''' list.
    ''' </summary>
    Public ReadOnly Property OwnershipTypes As IList(Of Lookup.VendorOwnershipType)
        Get
            Return ConfigurationVM.VendorOwnershipTypes.Where(Function(_VOT) _VOT.IsActive = True).ToList
        End Get
    End Property
    ''' <summary>
    ''' Switching ownership also clears the FederalTaxID errors because the tax ID requirement
    ''' depends on the type. A non-corporate type with a parent selected drops the parent by writing
    ''' m_VendorParent directly. The VendorParent setter's updates to CorporateOwners, approval and
    ''' name therefore do not run.
    ''' </summary>
    Public Property OwnershipType As Lookup.VendorOwnershipType
        Get
            Return m_OwnershipType
        End Get
        Set(value As Lookup.VendorOwnershipType)
            m_OwnershipType = value
            PageIsDirty = True
            ClearValidationErrors("OwnershipType")
            ClearValidationErrors("FederalTaxID")

            ' A corporate type blanks the tax ID. Choosing an approved parent afterwards fills it
            ' from that parent.
            If value.IsCorporate = True Then
                FedIDRequired = True
                VendorParentVisible = True
                FederalTaxID = String.Empty
                IsUnderCorporateOwnership = True
            Else
                FedIDRequired = False
                VendorParentVisible = False
                IsUnderCorporateOwnership = False
                If SelectedVendorParent.HasValue Then
                    FederalTaxID = String.Empty
                    m_VendorParent = Nothing
                End If
            End If
            ' SelectedVendorParent is raised as well because the non-corporate branch may have
            ' dropped the parent.
            OnOwnerTypeChanged()
            RaisePropertyChanged("OwnershipType", "SelectedVendorParent")

        End Set
    End Property

#End Region

#End Region


    ''' <summary>
    ''' A vendor screen for a new vendor: the local agencies, corporate parents and formula and grocery suppliers are
    ''' loaded; the contacts, owners, operation, the seven days of hours and the comments that the save copies start empty.
    ''' </summary>
    Public Sub New()
        ' Lookups are loaded up front. VendorParentsFiltered and SelectedVendorParent read the
        ' full parent list held here.
        m_LocalAgencies = Tormevo.Model.Vendor.GetLocalAgencies()
        m_VendorParents = Model.VendorParent.GetvendorParentAll.ToList
        ' These collections exist before GetAllFormulaSupplier and GetAllGrocerySupplier run.
        m_FormulaSuppliers = New ObservableCollection(Of FormulaSupplierVM)
        m_GrocerySuppliers = New ObservableCollection(Of GrocerySupplierVM)
        GetAllFormulaSupplier()
        GetAllGrocerySupplier()
        m_VendorContacts = New ObservableCollection(Of VendorContactPerson)
        m_VendorOwners = New ObservableCollection(Of VendorOwner)
        m_InActiveVendorOwners = New ObservableCollection(Of VendorOwner)
        m_VendorToVendorOwnersModel = New List(Of VendorToVendorOwner)
        m_VendorOperations = New VendorOperations
        m_VendorOperationModel = New Tormevo.Model.VendorOperation
        m_VendorHoursOfOperations = New List(Of HoursOfOperation)
        m_ThreadedCommentsVM = New ThreadedComments()
        ' Each day's hours go through its property setter, one object per day of the week.
        SundayHoursOfOperation = New VendorHoursOfOperation(VendorHoursOfOperation.DayOfWeek.Sunday)
        MondayHoursOfOperation = New VendorHoursOfOperation(VendorHoursOfOperation.DayOfWeek.Monday)
        TuesdayHoursOfOperation = New VendorHoursOfOperation(VendorHoursOfOperation.DayOfWeek.Tuesday)
        WednesdayHoursOfOperation = New VendorHoursOfOperation(VendorHoursOfOperation.DayOfWeek.Wednesday)
        ThursdayHoursOfOperation = New VendorHoursOfOperation(VendorHoursOfOperation.DayOfWeek.Thursday)
        FridayHoursOfOperation = New VendorHoursOfOperation(VendorHoursOfOperation.DayOfWeek.Friday)
        SaturdayHoursOfOperation = New VendorHoursOfOperation(VendorHoursOfOperation.DayOfWeek.Saturday)
    End Sub

    ''' <summary>
    ''' A vendor screen for the new vendor that pre-screen describes: its model vendor is saved, with a new
    ''' authorization (which the save makes a new application with its checklist); its name, IDs, store type,
    ''' physical address, phone, fax and local agency are taken over.
    ''' </summary>
    Public Sub New(ByVal PreScreen As VendorPreScreen)
        ' The parameterless constructor runs first, so the lookups and empty collections exist
        ' before the pre-screen values are copied over.
        Me.New()
        m_VendorModel = PreScreen.VendorModel
        ' The same new authorization object becomes both the model's current authorization and the
        ' one this screen edits.
        m_VendorModel.CurrentVendorAuthorization = New Tormevo.Model.VendorAuthorization
        m_VendorAuthorizationToModify = m_VendorModel.CurrentVendorAuthorization
        ' Fields are written directly, so the setters' validation, dirty flag and notifications do
        ' not run for these values.
        m_Name = PreScreen.Name
        m_SNAPID = PreScreen.SNAPID
        m_FederalTaxID = PreScreen.FederalTaxID
        m_StateTaxID = PreScreen.StateTaxID
        m_FoodPermitNumber = PreScreen.FoodPermitNumber
        m_StoreType = PreScreen.StoreType
        m_PhysicalAddressVM = PreScreen.PhysicalAddress
        m_Phone = PreScreen.Phone
        m_Fax = PreScreen.Fax
        m_SelectedLocalAgency = PreScreen.SelectedLocalAgency
    End Sub

    ''' <summary>
    ''' A vendor screen for a saved vendor, editing that authorization of it: the vendor, its operation and hours
    ''' and its comments are loaded.
    ''' </summary>
    Public Sub New(ByVal VendorModel As Tormevo.Model.Vendor, ByVal Authorization As Tormevo.Model.VendorAuthorization)
        ' Lookups and empty collections are created first. The lines below replace only what the
        ' saved vendor provides.
        Me.New()
        m_VendorModel = VendorModel
        m_VendorAuthorizationToModify = Authorization
        ' The model's status decides IsVendorEnabled for everything this screen gates on it.
        m_VendorStatus = VendorModel.VendorStatus
        ' Without a current operation, the empty operation from the parameterless constructor
        ' stays, and its ID is used for the hours lookup.
        If VendorModel.CurrentVendorOperation IsNot Nothing Then m_VendorOperationModel = VendorModel.CurrentVendorOperation
        m_VendorHoursOfOperations = VendorModel.GetHoursOfOperation(m_VendorOperationModel.ID)
        ' Without a comment thread ID, the empty ThreadedComments created earlier is kept.
        If VendorModel.CommentThreadID.HasValue Then m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = VendorModel.CommentThreadID.Value})
        ' SetValues runs last, after the model, authorization, operation and hours are in place.
        SetValues()
    End Sub

End Class
