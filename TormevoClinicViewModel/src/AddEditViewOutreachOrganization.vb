' Backs a screen for creating, editing and viewing an outreach organization: its name, type,
' physical and mailing addresses, phone and fax, email, website, contact persons, sites, weekly
' hours, and the local agencies and clinics it is linked to. The constructor that takes an ID
' loads the stored model, and every constructor runs Initialize, which loads the type list, builds
' the work-location lists for the logged-in user and wires the event handlers. SetValues then
' copies the loaded model into the bound properties. Saving runs Validate, checks for duplicates
' on new records, maps the properties back with CopyValues, and writes the organization and then
' each site inside one TransactionScope. Contacts and sites are edited in popup view models whose
' save and cancel events update the observable collections here. The lists of state agencies,
' local agencies and clinics are Shared fields, so every instance reads the set most recently
' loaded.
Imports System.Collections.ObjectModel
Imports System.Transactions
Imports System.Windows.Input
Imports Tormevo.Framework.EnumsNET
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
''' <summary>
''' Relies on ViewModelBase for PageIsDirty, the validation error store (AddValidationError,
''' ClearValidationErrors, HasBeenValidated, IsValidationErrorSummaryVisible), PostStatusMessage,
''' ShowMessageBox and RaisePropertyChanged, which the methods below call throughout.
''' </summary>
Public Class AddEditViewOutreachOrganization
    Inherits ViewModelBase
    ''' <summary>
    ''' One message box view model is created per screen. It is assigned to this view model's
    ''' MessageBoxVM and to each contact popup's MessageBoxVM, so the screen and its popups display
    ''' prompts through the same instance.
    ''' </summary>
    Private m_MessageBoxVM As New MessageBoxVM
    ''' <summary>
    ''' Only the constructor that loads by ID fills this, through InitializeAuditDetails. The other
    ''' two constructors leave it Nothing, so a view bound to it shows no audit data for a new
    ''' record.
    ''' </summary>
    Public Property AuditDetailsVM As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(ByVal Value As AuditDetails)
            m_AuditDetailsVM = Value
            Me.RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property
    ''' <summary>
    ''' Written to the model in CopyValues. SetValues does not read it from the loaded model, so
    ''' when an existing record is opened it holds whatever was last set through this property.
    ''' </summary>
    Public Property Comments As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
            RaisePropertyChanged("Comments")
        End Set
    End Property
    ''' <summary>
    ''' Set by each constructor. The parameterless constructor always uses True, and the other two
    ''' take the caller's value. Nothing else in the class reads it to change behaviour.
    ''' </summary>
    Public Property IsEditMode As Boolean
        Get
            Return m_IsEditMode
        End Get
        Set(value As Boolean)
            m_IsEditMode = value
            RaisePropertyChanged("IsEditMode")
        End Set
    End Property
    Private m_AuditDetailsVM As AuditDetails
    Private m_IsEditMode As Boolean
    ''' <summary>
    ''' Starts True and backs both IsRequired and the read-only IsActuallyRequired. The IsRequired
    ''' setter raises change notifications for both names.
    ''' </summary>
    Private m_IsRequired As Boolean = True
    ''' <summary>
    ''' SaveButtonPressed is raised only at the end of a successful save, after navigation has been
    ''' requested and the success message has been posted. Subscribers therefore see the model that
    ''' InsertOrUpdateOutreachOrganization returned.
    ''' </summary>
    Public Delegate Sub SaveButtonPressedEventHandler()
    Public Event SaveButtonPressed As SaveButtonPressedEventHandler
    Public Delegate Sub CancelButtonPressedEventHandler()
    Public Event CancelButtonPressed As CancelButtonPressedEventHandler
    ''' <summary>
    ''' Holds the site popup that is currently open. A site command replaces it each time it runs,
    ''' and its SaveButtonPressed and CancelButtonPressed events are wired to
    ''' OnOutreachOrganizationSiteSave and OnOutreachOrganizationSiteCancel.
    ''' UpdateOutreachOrganizationSites reads IsNew and OutreachOrganizationSite from it.
    ''' </summary>
    Private m_AddEditViewOutreachOrganizationSitePopup As AddEditViewOutreachOrganizationSitePopup
    Private m_OutreachOrganizationContactVM As OutreachOrganizationContactPerson
    ''' <summary>
    ''' The model being edited. CopyValues replaces it with a new instance when its ID is 0. After a
    ''' save it is replaced again by the object that InsertOrUpdateOutreachOrganization returns, and
    ''' the site loop takes that object's ID as the parent ID.
    ''' </summary>
    Private m_OutreachOrganizationModel As Model.OutreachOrganization
    ''' <summary>
    ''' A scratch list that is rebuilt during each save. It is first cleared and filled with the
    ''' organization's contacts. For each site it is then replaced by a new list holding only that
    ''' site's contacts.
    ''' </summary>
    Private m_OutreachOrganizationContacts As New List(Of Model.OutreachOrganizationContactPerson)
    Private m_OutreachOrganizationSites As New ObservableCollection(Of OutreachOrganizationSite)
    Private m_SelectedOutreachOrganizationSite As OutreachOrganizationSite
    Private m_OutreachOrganizationContactPersons As New ObservableCollection(Of OutreachOrganizationContactPerson)
    Private m_SelectedOutreachOrganizationContactPerson As OutreachOrganizationContactPerson
    Private m_Name As String
    ''' <summary>
    ''' Loaded once in Initialize. SetValues matches the stored type against this list by ID, so the
    ''' selected item is one of the list's own instances.
    ''' </summary>
    Private m_OutreachOrganizationTypes As IList(Of OutreachOrganizationType)
    Private m_SelectedOutreachType As OutreachOrganizationType
    ''' <summary>
    ''' Both address controls start on empty Address objects. SetValues always replaces the physical
    ''' one when loading a stored record, but replaces the mailing one only when the stored record
    ''' marks the mailing address as different.
    ''' </summary>
    Private m_PhysicalAddress As New AddressControlVM(New Address, AddressType.Physical, False)
    Private m_MailingAddress As New AddressControlVM(New Address, AddressType.Mailing, False)
    Private m_IsMailingAddressDifferent As Boolean = False
    Private m_TelephoneNumber As String
    ''' <summary>
    ''' The IDs of the stored phone and fax records. CopyValues puts them into the new Phone
    ''' objects, so a save targets the existing rows. They stay 0 when the loaded model has no phone
    ''' or fax.
    ''' </summary>
    Private m_TelephoneNumberID As Integer
    Private m_FaxNumber As String
    Private m_FaxNumberID As Integer
    Private m_EmailAddress As String
    Private m_WebsiteURL As String
    Private m_SelectedLocalAgencies As New List(Of Model.LocalAgency)
    Private m_StateAgency As Model.StateAgency
    Private m_SelectedClinics As New List(Of Model.Clinic)
    Private m_Comments As String
    Private m_IsDefaultLocationNotSetOrChanged As Boolean
    Private m_LocalAgencies As List(Of LocalAgencyCheckboxList)
    Private m_Clinics As ObservableCollection(Of ClinicCheckboxList)
    ''' <summary>
    ''' Link rows that CopyValues builds. Rows for checked local agencies carry ClinicID 0, and rows
    ''' for checked clinics carry a real ClinicID. Both lists go to
    ''' InsertOrUpdateOutreachOrganization, and SetValues later tells the two kinds apart by
    ''' ClinicID.
    ''' </summary>
    Private m_OutreachToLocalAgencies As New List(Of OutreachOrganizationToClinic)
    Private m_OutreachToClinics As New List(Of OutreachOrganizationToClinic)
    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyLocation
    Private m_SelectedClinic As ClinicLocation
    Private m_UpdateDefaultLocation As Boolean

    Private m_IsOKVisible As Boolean
    Private m_IsCancelVisible As Boolean
    Private m_IsGeneric1Visible As Boolean
    ''' <summary>
    ''' These Shared lists are common to all instances of this view model.
    ''' GetAllWorkLocationsForUser overwrites all of them each time it runs, and Initialize triggers
    ''' it for every new instance, so they always reflect the most recent load.
    ''' </summary>
    Private Shared m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private Shared m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private Shared m_AllClinicsForUser As List(Of ClinicVM)

    ''' <summary>
    ''' IDs of the state agencies, local agencies and clinics where the user has special access.
    ''' They drive SetInitialDefaultLocationContext, SetLocationAccessLevel and the
    ''' HasStateAgencyLevelAccess checks.
    ''' </summary>
    Private Shared m_SpecialAccessStateAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessLocalAgencyIDsForUser As List(Of Integer)
    Private Shared m_SpecialAccessClinicIDsForUser As List(Of Integer)

    Private m_SelectLocationPromptMessage As String
    Private m_ShowSelectLocationPromptMessage As Boolean
    Private m_IsStateAgencyLevelAccessSelected As Boolean
    Private m_IsLocalAgencyLevelAccessSelected As Boolean
    Private m_IsClinicLevelAccessSelected As Boolean

    Private m_HasClinicLevelAccess As Boolean
    Private m_HasStateAgencyLevelAccess As Boolean
    Private m_HasLocalAgencyLevelAccess As Boolean
    ''' <summary>
    ''' Set by SetInitialDefaultLocationContext from the first of the user's default locations that
    ''' appears in the special-access lists. When none matches it keeps the enum's default value.
    ''' The three level-selection setters and CheckDefaultState compare against it.
    ''' </summary>
    Private m_DefaultLocationContext As LocationContext
    ''' <summary>
    ''' Rebuilt by CopyValues as seven rows, Sunday through Saturday, and handed to
    ''' InsertOrUpdateOutreachOrganization through the OutreachOrganizationHoursOfOperations
    ''' property.
    ''' </summary>
    Private m_OutreachOrganizationHoursOfOperations As New List(Of OutreachOrganizationHoursOfOperation)
    Private m_TwentyFourHours As Boolean
    Private m_TwentyFourHoursEnabled As Boolean = True
    ''' <summary>
    ''' One editable hours object per weekday. Initialize gives each its Day value and subscribes
    ''' HoursOfOperationPropertyChanged, so an edit to a start or end time revalidates that day.
    ''' </summary>
    Private m_SundayHoursOfOperation As New VendorHoursOfOperation
    Private m_MondayHoursOfOperation As New VendorHoursOfOperation
    Private m_TuesdayHoursOfOperation As New VendorHoursOfOperation
    Private m_WednesdayHoursOfOperation As New VendorHoursOfOperation
    Private m_ThursdayHoursOfOperation As New VendorHoursOfOperation
    Private m_FridayHoursOfOperation As New VendorHoursOfOperation
    Private m_SaturdayHoursOfOperation As New VendorHoursOfOperation
    Private m_PrintLabelsPopup As PrintLabels
    ''' <summary>
    ''' Stores PageIsDirty as it was just before a site popup opened. The popup is opened with
    ''' PageIsDirty forced to False, and OnOutreachOrganizationSiteCancel puts this value back.
    ''' </summary>
    Private m_TempPageIsDirty As Boolean
    Private m_LocalAgencyChecked As List(Of LocalAgencyCheckboxList)

    ''' <summary>
    ''' Filled by SetValues with the clinic checkboxes that were linked to the organization in
    ''' storage. It is then used to decide which local agencies start expanded.
    ''' </summary>
    Private m_ClinicsChecked As List(Of ClinicCheckboxList)

    ''' <summary>
    ''' Holds one checkbox per clinic the user can reach. ConvertToClinicLocation builds it, and the
    ''' entries are shared with Clinics, which shows only the clinics of expanded local agencies.
    ''' CopyValues reads the Checked flags from this list and not from Clinics.
    ''' </summary>
    Private m_AllClinicCheckBox As List(Of ClinicCheckboxList)

    ''' <summary>
    ''' Creates an empty organization in edit mode. SetValues is not called, so the fields keep
    ''' their declared defaults.
    ''' </summary>
    Public Sub New()
        m_OutreachOrganizationModel = New Model.OutreachOrganization()
        m_IsEditMode = True
        Initialize()
    End Sub
    ''' <summary>
    ''' Same as the parameterless constructor, except that the caller chooses the edit mode.
    ''' </summary>
    Public Sub New(ByVal IsEditMode As Boolean)
        m_OutreachOrganizationModel = New Model.OutreachOrganization()
        m_IsEditMode = IsEditMode
        Initialize()
    End Sub
    ''' <summary>
    ''' Loads an existing organization. Initialize must run before SetValues because SetValues
    ''' depends on OutreachOrganizationTypes, LocalAgencies and AllClinicCheckBox, all of which
    ''' Initialize fills. The audit details are copied last, from the loaded model.
    ''' </summary>
    Public Sub New(ByVal IsEditMode As Boolean, ByVal OutreachOrganizationID As Integer)
        m_IsEditMode = IsEditMode
        m_OutreachOrganizationModel = Model.OutreachOrganization.GetOutreachOrganizationByID(OutreachOrganizationID)
        Initialize()
        SetValues()
        InitializeAuditDetails()
    End Sub

    ''' <summary>
    ''' Each read of the property returns a new RelayCommand. Save can execute only while
    ''' SecurityManager.HasUpdateAccess(60042, True) returns True, and the other editing commands
    ''' below use the same check.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    ''' <summary>
    ''' Cancel has no can-execute predicate, so it stays available whatever the user's update
    ''' access.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property CopyHoursOfOperation As ICommand
        Get
            Return New RelayCommand(AddressOf OnCopyHoursOfOperation, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    Public ReadOnly Property AddNewOutreachSiteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddNewOutreachSiteCommand, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    Public ReadOnly Property ContactPopupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnContactPopup, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    Public ReadOnly Property DeleteContact As ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveContact, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    Public ReadOnly Property EditContact As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditContact, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    ''' <summary>
    ''' Unlike EditContact, the double-click edit has no access check. A user without update access
    ''' can still open the contact popup this way.
    ''' </summary>
    Public ReadOnly Property DoubleClickEditContact As ICommand
        Get
            Return New RelayCommand(AddressOf OnDoubleClickEditContact)
        End Get
    End Property

    Public ReadOnly Property EditOutreachSiteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditOutreachSiteCommand, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    ''' <summary>
    ''' Like the contact double-click, this command has no access check. It opens the site popup for
    ''' SelectedOutreachOrganizationSite.
    ''' </summary>
    Public ReadOnly Property DoubleClickOutreachSiteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDoubleClickOutreachSiteCommand)
        End Get
    End Property

    Public ReadOnly Property DeleteOutreachSiteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteOutreachSiteCommand, Function() SecurityManager.HasUpdateAccess(60042, True))
        End Get
    End Property

    ''' <summary>
    ''' Copies the four audit fields from the loaded model. It assigns the backing field directly,
    ''' so no AuditDetailsVM change notification is raised. It is called only by the loading
    ''' constructor, after SetValues.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        m_AuditDetailsVM = New AuditDetails()
        m_AuditDetailsVM.CreatedDate = m_OutreachOrganizationModel.CreatedDate
        m_AuditDetailsVM.CreatedByUser = m_OutreachOrganizationModel.CreatedBy
        m_AuditDetailsVM.LastModifiedDate = m_OutreachOrganizationModel.LastModifiedDate
        m_AuditDetailsVM.LastModifiedByUser = m_OutreachOrganizationModel.LastModifiedBy

    End Sub

    ''' <summary>
    ''' Runs from every constructor. It loads the types, builds the user's location lists and sets
    ''' state-agency level access, assigns each weekday its Day, subscribes to hour edits and
    ''' address print-label clicks, and turns on error listening. Several setters called after the
    ''' first line (OutreachOrganizationTypes, LocalAgencies, HasStateAgencyLevelAccess) set
    ''' PageIsDirty back to True.
    ''' </summary>
    Private Sub Initialize()
        Me.PageIsDirty = False
        Me.OutreachOrganizationTypes = Model.OutreachOrganization.GetOutreachOrganizationTypes()

        ' Loads the work locations, fixes the default location context, selects the user's current
        ' state agency and fills LocalAgencies. Later steps depend on these being in place.
        InitializeSwitchClinic()
        ' Setting this to True clears the local-agency and clinic selections through their setters
        ' and runs CheckDefaultState.
        IsStateAgencyLevelAccessSelected = True

        'Update Hours of Operation Week day to Sunday to Friday
        m_SaturdayHoursOfOperation.Day = VendorHoursOfOperation.DayOfWeek.Saturday
        ' IsHoursInvalid builds its error field name from Day. For example, Monday gives
        ' "MondayHoursOfOperation", which matches the property name the view binds to, so Day has
        ' to be set on every day object before any validation runs.
        m_SundayHoursOfOperation.Day = VendorHoursOfOperation.DayOfWeek.Sunday
        m_MondayHoursOfOperation.Day = VendorHoursOfOperation.DayOfWeek.Monday
        m_TuesdayHoursOfOperation.Day = VendorHoursOfOperation.DayOfWeek.Tuesday
        m_WednesdayHoursOfOperation.Day = VendorHoursOfOperation.DayOfWeek.Wednesday
        m_ThursdayHoursOfOperation.Day = VendorHoursOfOperation.DayOfWeek.Thursday
        m_FridayHoursOfOperation.Day = VendorHoursOfOperation.DayOfWeek.Friday

        ' Handlers are attached to the initial day objects here. The day property setters attach
        ' the same handler to any replacement object assigned later.
        AddHandler m_SundayHoursOfOperation.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
        AddHandler m_MondayHoursOfOperation.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
        AddHandler m_TuesdayHoursOfOperation.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
        AddHandler m_WednesdayHoursOfOperation.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
        AddHandler m_ThursdayHoursOfOperation.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
        AddHandler m_FridayHoursOfOperation.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
        AddHandler m_SaturdayHoursOfOperation.PropertyChanged, AddressOf HoursOfOperationPropertyChanged

        Me.HelpLink = Help.Maintain_Outreach_Organizations
        'to enable error checking
        Me.ListenforErrorChanges = True

        ' Clean up the Print Mailing Labels Subscriber 
        ' (this avoids duplicate subscriptions when user back-click then re-navigate to this screen)
        RemoveHandler MailingAddress.PrintMailingLabelButtonClicked,
            AddressOf Me.OnPrintMailingAddress

        ' Subscribe the Print Mailing Labels button clicked event
        AddHandler MailingAddress.PrintMailingLabelButtonClicked,
            AddressOf Me.OnPrintMailingAddress

        ' Clean up the Print Mailing Labels Subscriber 
        ' (this avoids duplicate subscriptions when user back-click then re-navigate to this screen)
        RemoveHandler PhysicalAddress.PrintMailingLabelButtonClicked,
            AddressOf Me.OnPrintPhysicalAddress

        ' Subscribe the Print Mailing Labels button clicked event
        AddHandler PhysicalAddress.PrintMailingLabelButtonClicked,
            AddressOf Me.OnPrintPhysicalAddress

    End Sub
    ''' <summary>
    ''' Publishes navigation back to the organization list with IgnoreDirtyPageMessage False, after
    ''' setting PageIsDirty to True. The request therefore goes out while the page is marked dirty.
    ''' CancelButtonPressed is not raised here.
    ''' </summary>
    Private Sub OnCancel(NavigateTo As Object)
        PageIsDirty = True
        Dim eventAggregator As Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
        eventAggregator.Publish(New Events.NavMgrNavigationPayload With {
                                           .View = "CreateAndMaintainOutreachOrganizations",
                                           .IgnoreDirtyPageMessage = False})

    End Sub

    ''' <summary>
    ''' Calls OnThreadedSave on the same thread and passes the command parameter through.
    ''' OnThreadedSave does not read it.
    ''' </summary>
    Private Sub OnSave(NavigateTo As Object)
        OnThreadedSave(NavigateTo)
    End Sub
    ''' <summary>
    ''' Validates, checks for duplicates on new records, maps the properties onto the model, then
    ''' writes the organization and its sites in one transaction before navigating back. Any early
    ''' return leaves the screen open, with validation errors showing or a failure status posted.
    ''' </summary>
    Private Sub OnThreadedSave(ByVal Paramater As Object)


        ' Validate() clears every error and rechecks the form, including the address controls'
        ' errors. When it returns False, PageIsDirty is set back to True so that the pending
        ' changes are not treated as saved.
        If Validate() Then
            PageIsDirty = False

            ' check for duplicate only for new Outreach Organization
            If (m_OutreachOrganizationModel.ID = 0) Then
                Dim matchingOulOrg As List(Of Model.OutreachOrganization) = m_OutreachOrganizationModel.FindDuplicateOutreachs(PhysicalAddress.Address)
                Dim DuplicateOutreachOrganizationNameFound As Boolean = m_OutreachOrganizationModel.DuplicateCheck(Name)
                m_OutreachOrganizationModel.CurrentPhysicalAddress = PhysicalAddress.Address
                If DuplicateOutreachOrganizationNameFound Then
                    AddValidationError("Name", StringTable.OutreachOrganization.ValidationErrorMessages.DuplicateName, MessageType.Erratum)
                    RaisePropertyChanged("Name")
                    Me.IsValidationErrorSummaryVisible = True
                    Exit Sub
                End If

                ' A matching organization at the same physical address blocks the save. The error
                ' is attached to "StreetAddress1" so that it shows against the address field.
                If matchingOulOrg IsNot Nothing AndAlso matchingOulOrg.Count > 0 Then
                    AddValidationError("StreetAddress1", StringTable.OutreachOrganization.ValidationErrorMessages.MatchingOutreach, MessageType.Erratum)
                    RaisePropertyChanged("StreetAddress1")
                    Me.IsValidationErrorSummaryVisible = True
                    Exit Sub
                End If
            End If
            ' CopyValues builds a new model instance when the ID is 0, so the instance used for
            ' the duplicate checks above is replaced at this point.
            CopyValues()

            ' using System.Transactions.Transactionscope
            Using scope As New TransactionScope()
                ' The list is rebuilt from the screen's contacts on every save, so each save sends
                ' the full current set of contacts, including edits and additions made in the
                ' popups.
                m_OutreachOrganizationContacts.Clear()

                For Each contact In OutreachOrganizationContactPersons
                    Dim contactPerson As New Model.OutreachOrganizationContactPerson
                    contactPerson.ID = contact.ID
                    contactPerson.IsPrimary = contact.IsPrimary
                    ' A person row is rebuilt from the flat contact fields, keeping PersonID so
                    ' that an existing person is matched, along with the name and email the user
                    ' entered.
                    contactPerson.Person = New Model.Person With {.ID = contact.PersonID,
                                                 .FirstName = contact.FirstName,
                                                 .LastName = contact.LastName,
                                                 .EmailAddress = contact.EmailAddress}
                    ' Contact phones use phone type ID 1 and copy the contact's IsPrimary onto the
                    ' phone.
                    contactPerson.Phone = New Phone With {.ID = contact.PhoneID,
                                         .Number = contact.Phone,
                                         .lkPhoneTypeID = 1,
                                         .Family = Nothing,
                                         .IsPrimary = contact.IsPrimary}
                    contactPerson.Title = contact.Title
                    m_OutreachOrganizationContacts.Add(contactPerson)
                Next

                Try
                    ' The returned model replaces the field, so its ID, which is assigned on
                    ' insert, is available to the site loop below. Any exception posts the
                    ' save-failure message and exits, which rolls back the transaction.
                    m_OutreachOrganizationModel = m_OutreachOrganizationModel.InsertOrUpdateOutreachOrganization(m_OutreachOrganizationContacts, PhysicalAddress.Address, OutreachOrganizationHoursOfOperations, m_OutreachToLocalAgencies, m_OutreachToClinics)

                Catch
                    PostStatusMessage(StringTable.OutreachOrganization.InformationMessages.SaveFail)
                    Exit Sub
                End Try

                'Check if any of the Oulreachorganization site is there
                If (OutreachOrganizationSites.Count > 0) Then
                    For Each outreachOrganizationSite As OutreachOrganizationSite In OutreachOrganizationSites
                        Dim outreachOrgSiteModel As New Model.OutreachOrganizationSite
                        outreachOrgSiteModel.ID = outreachOrganizationSite.ID
                        outreachOrgSiteModel.OutreachOrganizationID = m_OutreachOrganizationModel.ID
                        outreachOrgSiteModel.lkOutreachOrganizationSiteTypeID = outreachOrganizationSite.lkOutreachOrganizationSiteTypeID
                        outreachOrgSiteModel.Name = outreachOrganizationSite.Name
                        outreachOrgSiteModel.EmailAddress = outreachOrganizationSite.EmailAddress
                        outreachOrgSiteModel.WebsiteURL = outreachOrganizationSite.WebsiteURL
                        outreachOrgSiteModel.IsMailAddressDifferent = outreachOrganizationSite.IsMailAddressDifferent
                        outreachOrgSiteModel.MailAddress = outreachOrganizationSite.MailAddress
                        outreachOrgSiteModel.MailingAddressID = outreachOrganizationSite.MailingAddressID
                        outreachOrgSiteModel.TelephoneNumberID = outreachOrganizationSite.TelephoneNumberID
                        ' A telephone Phone object is built only when the site has text in the
                        ' field. It uses type ID 2, the same as the organization's telephone. Fax
                        ' numbers follow the same rule below with type ID 5.
                        If Not String.IsNullOrEmpty(outreachOrganizationSite.TelephoneNumber) Then
                            outreachOrgSiteModel.TelephoneNumber = New Phone With {.ID = outreachOrganizationSite.TelephoneNumberID.Value,
                                                                                       .Number = outreachOrganizationSite.TelephoneNumber,
                                                                                       .Family = Nothing,
                                                                                       .lkPhoneTypeID = 2}
                        End If
                        outreachOrgSiteModel.FaxNumberID = outreachOrganizationSite.FaxNumberID

                        If Not String.IsNullOrEmpty(outreachOrganizationSite.FaxNumber) Then
                            outreachOrgSiteModel.FaxNumber = New Phone With {.ID = outreachOrganizationSite.FaxNumberID.Value,
                                                                                       .Number = outreachOrganizationSite.FaxNumber,
                                                                                       .Family = Nothing,
                                                                                       .lkPhoneTypeID = 5}

                        End If

                        ' A new list is created for each site so that every site is saved with
                        ' only its own contacts and not those of the organization or of earlier
                        ' sites.
                        m_OutreachOrganizationContacts = New List(Of Model.OutreachOrganizationContactPerson)
                        For Each contact In outreachOrganizationSite.OutreachOrganizationContactPersons
                            Dim contactPerson As New Model.OutreachOrganizationContactPerson
                            contactPerson.ID = contact.ID
                            contactPerson.IsPrimary = contact.IsPrimary
                            contactPerson.Person = New Model.Person With {.ID = contact.ID,
                                                         .FirstName = contact.FirstName,
                                                         .LastName = contact.LastName,
                                                         .EmailAddress = contact.EmailAddress}
                            contactPerson.Phone = New Phone With {.ID = contact.PhoneID,
                                                 .Number = contact.Phone,
                                                 .lkPhoneTypeID = 1,
                                                 .Family = Nothing,
                                                 .IsPrimary = contact.IsPrimary}
                            contactPerson.Title = contact.Title
                            m_OutreachOrganizationContacts.Add(contactPerson)

                        Next

                        Try
                            ' Only sites with ID 0 are passed to
                            ' InsertOrUpdateOutreachOrganizationSite. Sites that already exist are
                            ' not sent again from here. A failure posts the site failure message
                            ' and exits, which rolls back the whole transaction, including the
                            ' organization.
                            If (outreachOrgSiteModel.ID = 0) Then
                                outreachOrgSiteModel = outreachOrgSiteModel.InsertOrUpdateOutreachOrganizationSite(m_OutreachOrganizationContacts, outreachOrganizationSite.PhysicalAddress, outreachOrganizationSite.OutreachOrganizationHoursOfOperations.ToList)
                            End If
                        Catch
                            PostStatusMessage(StringTable.OutreachOrganizationSite.InformationMessages.SaveFail)
                            Exit Sub
                        End Try
                    Next

                End If
                ' Complete marks the transaction for commit, and the commit happens when the Using
                ' block disposes the scope. The navigation, status message and SaveButtonPressed
                ' below therefore run before that disposal.
                scope.Complete()
                Dim eventAggregator As Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
                eventAggregator.Publish("CreateAndMaintainOutreachOrganizations")
                PostStatusMessage(StringTable.OutreachOrganization.InformationMessages.SaveSuccess)
                PageIsDirty = False
                RaiseEvent SaveButtonPressed()

            End Using

        Else
            PageIsDirty = True
        End If

    End Sub

    ''' <summary>
    ''' Handles the print-label button of the mailing address control. Only Name and that control's
    ''' IsValid are checked, not the whole form. On success a PrintLabels popup opens with one label
    ''' addressed with the organization name and no contact fields.
    ''' </summary>
    Protected Sub OnPrintMailingAddress(Parameter As Address)
        ' Validate Name 
        Dim validated = True
        Validate("Name")
        If Me.HasError("Name") Then
            validated = False
        End If

        ' if valid, show validation summary if necessary
        If Not MailingAddress.IsValid Then
            validated = False
        End If

        ' if validated, print aMailing Label
        If validated Then
            Dim newMailingLabel As New List(Of MailingLabel)
            ' A label is added only when the first street line has text. Otherwise the popup opens
            ' with an empty label list.
            If (MailingAddress.Address.StreetAddress1.Length > 0) Then

                newMailingLabel.Add(New MailingLabel With {
                                .MailingAddress = MailingAddress.Address,
                                .Name = Name,
                                .ContactLastName = String.Empty,
                                .ContactFirstName = String.Empty,
                                .ContactTitle = String.Empty
                                })


            End If

            ' A new PrintLabels instance is created on every click, so the handler attached below
            ' sits on a fresh object and does not accumulate on the same one.
            Me.PrintLabels = New PrintLabels(newMailingLabel)
            Me.PrintLabels.ShowPopup = True
            AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Same as OnPrintMailingAddress, but validates and prints the physical address control.
    ''' </summary>
    Protected Sub OnPrintPhysicalAddress(Parameter As Address)
        ' Validate Name 
        Dim validated = True
        Validate("Name")
        If Me.HasError("Name") Then
            validated = False
        End If

        ' if valid, show validation summary if necessary
        If Not PhysicalAddress.IsValid Then
            validated = False
        End If

        ' if validated, print a Mailing Label
        If validated Then
            Dim newMailingLabel As New List(Of MailingLabel)
            If (PhysicalAddress.Address.StreetAddress1.Length > 0) Then

                newMailingLabel.Add(New MailingLabel With {
                                    .MailingAddress = PhysicalAddress.Address,
                                    .Name = Name,
                                    .ContactLastName = String.Empty,
                                    .ContactFirstName = String.Empty,
                                    .ContactTitle = String.Empty
                                    })

            End If

            Me.PrintLabels = New PrintLabels(newMailingLabel)
            Me.PrintLabels.ShowPopup = True
            AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Raised by the PrintLabels popup's PrintButtonPressed event. It only posts a completion
    ''' status.
    ''' </summary>
    Private Sub OnPrintLabelsPopupClosed()
        'hook to print labels popup close event
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub
    ''' <summary>
    ''' Opens the site popup for a new site. The selection is cleared first so that a later save
    ''' appends rather than replaces. The dirty flag is saved and then set to False, and navigation
    ''' is published with IgnoreDirtyPageMessage True so that the switch to the popup view is not
    ''' blocked. The popup's events are wired after the publish call.
    ''' </summary>
    Private Sub OnAddNewOutreachSiteCommand(param As Object)
        SelectedOutreachOrganizationSite = Nothing
        m_AddEditViewOutreachOrganizationSitePopup = New AddEditViewOutreachOrganizationSitePopup(Me)
        m_TempPageIsDirty = PageIsDirty
        PageIsDirty = False
        Dim eventAggregator As Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
        eventAggregator.Publish(New Events.NavMgrNavigationPayload With {
                           .View = "AddEditViewOutreachOrganizationSitePopup",
                           .ViewModel = m_AddEditViewOutreachOrganizationSitePopup,
                           .IgnoreDirtyPageMessage = True
                           })
        AddHandler m_AddEditViewOutreachOrganizationSitePopup.SaveButtonPressed, AddressOf OnOutreachOrganizationSiteSave
        AddHandler m_AddEditViewOutreachOrganizationSitePopup.CancelButtonPressed, AddressOf OnOutreachOrganizationSiteCancel

    End Sub
    ''' <summary>
    ''' Works like the edit command, but takes the site from the bound
    ''' SelectedOutreachOrganizationSite instead of the command parameter. It passes the site's
    ''' model, contacts and hours to the popup constructor.
    ''' </summary>
    Private Sub OnDoubleClickOutreachSiteCommand(param As Object)
        m_AddEditViewOutreachOrganizationSitePopup = New AddEditViewOutreachOrganizationSitePopup(Me, SelectedOutreachOrganizationSite.OutreachOrganizationSiteModel, SelectedOutreachOrganizationSite.OutreachOrganizationContactPersons, SelectedOutreachOrganizationSite.OutreachOrganizationHoursOfOperations)
        m_TempPageIsDirty = PageIsDirty
        PageIsDirty = False
        Dim eventAggregator As Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
        eventAggregator.Publish(New Events.NavMgrNavigationPayload With {
                           .View = "AddEditViewOutreachOrganizationSitePopup",
                           .ViewModel = m_AddEditViewOutreachOrganizationSitePopup,
                           .IgnoreDirtyPageMessage = True
                           })
        AddHandler m_AddEditViewOutreachOrganizationSitePopup.SaveButtonPressed, AddressOf OnOutreachOrganizationSiteSave
        AddHandler m_AddEditViewOutreachOrganizationSitePopup.CancelButtonPressed, AddressOf OnOutreachOrganizationSiteCancel
    End Sub
    ''' <summary>
    ''' Sets the selection from the command parameter before building the popup, because
    ''' UpdateOutreachOrganizationSites later uses SelectedOutreachOrganizationSite to find the row
    ''' to replace.
    ''' </summary>
    Private Sub OnEditOutreachSiteCommand(param As Object)
        SelectedOutreachOrganizationSite = TryCast(param, OutreachOrganizationSite)
        m_AddEditViewOutreachOrganizationSitePopup = New AddEditViewOutreachOrganizationSitePopup(Me, SelectedOutreachOrganizationSite.OutreachOrganizationSiteModel, SelectedOutreachOrganizationSite.OutreachOrganizationContactPersons, SelectedOutreachOrganizationSite.OutreachOrganizationHoursOfOperations)

        m_TempPageIsDirty = PageIsDirty
        PageIsDirty = False
        Dim eventAggregator As Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
        eventAggregator.Publish(New Events.NavMgrNavigationPayload With {
                           .View = "AddEditViewOutreachOrganizationSitePopup",
                           .ViewModel = m_AddEditViewOutreachOrganizationSitePopup,
                           .IgnoreDirtyPageMessage = True
                           })
        AddHandler m_AddEditViewOutreachOrganizationSitePopup.SaveButtonPressed, AddressOf OnOutreachOrganizationSiteSave
        AddHandler m_AddEditViewOutreachOrganizationSitePopup.CancelButtonPressed, AddressOf OnOutreachOrganizationSiteCancel

    End Sub


    ''' <summary>
    ''' Stores the clicked site in the backing field, which the SelectedOutreachOrganizationSite
    ''' property returns, and then asks for confirmation. OnMessageBoxDeleteSite removes that same
    ''' object.
    ''' </summary>
    Private Sub OnDeleteOutreachSiteCommand(param As Object)
        m_SelectedOutreachOrganizationSite = TryCast(param, OutreachOrganizationSite)
        ShowMessageBox(StringTable.OutreachOrganization.InformationMessages.DeleteConfirmation, "Remove Outreach Organization Site", MessageBoxButton.OkCancel, MessageBoxImage.Information, m_SelectedOutreachOrganizationSite, AddressOf OnMessageBoxDeleteSite, False, False)
    End Sub
    ''' <summary>
    ''' Acts only when a result arrived and it was Ok. The site is removed from the in-memory
    ''' collection only. No store call is made here.
    ''' </summary>
    Private Sub OnMessageBoxDeleteSite(ByVal Param As MessageBoxButtonPressedEventArgs)
        If (Param IsNot Nothing) AndAlso (Param.Result = MessageBoxResult.Ok) Then
            OutreachOrganizationSites.Remove(SelectedOutreachOrganizationSite)
            RaisePropertyChanged("OutreachOrganizationSites")
            PostStatusMessage(StringTable.OutreachOrganization.InformationMessages.DeleteSuccess)
        End If


    End Sub
    ''' <summary>
    ''' Opens the contact popup for a new contact. The selection is cleared, and the popup gets the
    ''' shared message box and handlers for both save and cancel.
    ''' </summary>
    Private Sub OnContactPopup(NavigateTo As Object)
        SelectedOutreachOrganizationContactPerson = Nothing
        OutreachOrganizationContactVM = New OutreachOrganizationContactPerson
        Me.MessageBoxVM = m_MessageBoxVM
        OutreachOrganizationContactVM.MessageBoxVM = Me.MessageBoxVM
        OutreachOrganizationContactVM.ShowPopup = True
        AddHandler OutreachOrganizationContactVM.SaveButtonPressed, AddressOf OnContactPopupClosed
        AddHandler OutreachOrganizationContactVM.CancelButtonPressed, AddressOf OnCancelContactPopup
    End Sub
    ''' <summary>
    ''' Merges the popup's contact back into the list. An edited contact replaces the selected one
    ''' at the same index. A new contact is appended. If the incoming contact is primary, every
    ''' other contact is set non-primary first. Example: for [A primary, B], editing B to primary
    ''' removes B, clears A's flag and inserts the new B at index 1, giving [A, B primary].
    ''' </summary>
    Private Sub OnContactPopupClosed()
        If (OutreachOrganizationContactPersons Is Nothing) Then
            OutreachOrganizationContactPersons = New ObservableCollection(Of OutreachOrganizationContactPerson)
        End If
        If (OutreachOrganizationContactVM.IsNew = False) Then
            Dim index As Integer = OutreachOrganizationContactPersons.IndexOf(SelectedOutreachOrganizationContactPerson)
            OutreachOrganizationContactPersons.Remove(SelectedOutreachOrganizationContactPerson)

            If OutreachOrganizationContactVM.IsPrimary Then
                For Each maintainOutreachContactPerson As OutreachOrganizationContactPerson In OutreachOrganizationContactPersons
                    maintainOutreachContactPerson.IsPrimary = False
                Next
            End If
            OutreachOrganizationContactPersons.Insert(index, OutreachOrganizationContactVM)
        Else
            If OutreachOrganizationContactVM.IsPrimary = True Then
                For Each maintainOutreachContactPerson As OutreachOrganizationContactPerson In OutreachOrganizationContactPersons
                    maintainOutreachContactPerson.IsPrimary = False
                Next
            End If
            OutreachOrganizationContactPersons.Add(OutreachOrganizationContactVM)
        End If
        PageIsDirty = True
        RaisePropertyChanged("OutreachOrganizationContactPersons")
    End Sub
    ''' <summary>
    ''' Only refreshes the bound list. The list contents are not changed on cancel.
    ''' </summary>
    Private Sub OnCancelContactPopup()
        'hook for on cancel contact person when popup is present
        RaisePropertyChanged("OutreachOrganizationContactPersons")
    End Sub
    ''' <summary>
    ''' Opens the popup on a copy built from the selected contact's stored model. Only
    ''' SaveButtonPressed is wired here, and PageIsDirty is not set when the popup opens.
    ''' </summary>
    Private Sub OnDoubleClickEditContact(e As Object)
        OutreachOrganizationContactVM = New OutreachOrganizationContactPerson(SelectedOutreachOrganizationContactPerson.OutreachOrganizationContactPersonModel)
        Me.MessageBoxVM = m_MessageBoxVM
        OutreachOrganizationContactVM.MessageBoxVM = Me.MessageBoxVM
        OutreachOrganizationContactVM.ShowPopup = True
        AddHandler OutreachOrganizationContactVM.SaveButtonPressed, AddressOf OnContactPopupClosed
    End Sub
    ''' <summary>
    ''' Takes the contact from the command parameter, opens the popup on a view model built from its
    ''' stored model, and marks the page dirty as soon as the popup opens.
    ''' </summary>
    Private Sub OnEditContact(NavigateTo As Object)
        SelectedOutreachOrganizationContactPerson = TryCast(NavigateTo, OutreachOrganizationContactPerson)
        OutreachOrganizationContactVM = New OutreachOrganizationContactPerson(SelectedOutreachOrganizationContactPerson.OutreachOrganizationContactPersonModel)
        Me.MessageBoxVM = m_MessageBoxVM
        OutreachOrganizationContactVM.MessageBoxVM = Me.MessageBoxVM
        OutreachOrganizationContactVM.ShowPopup = True
        AddHandler OutreachOrganizationContactVM.SaveButtonPressed, AddressOf OnContactPopupClosed
        PageIsDirty = True
    End Sub
    ''' <summary>
    ''' Marks the page dirty before the confirmation is answered, so cancelling the prompt still
    ''' leaves the page dirty.
    ''' </summary>
    Private Sub OnRemoveContact(NavigateTo As Object)
        PageIsDirty = True

        m_SelectedOutreachOrganizationContactPerson = TryCast(NavigateTo, OutreachOrganizationContactPerson)
        ShowMessageBox(StringTable.OutreachOrganization.InformationMessages.DeleteContactConfirmation, "Remove Outreach Organization Contact", MessageBoxButton.OkCancel, MessageBoxImage.Information, m_SelectedOutreachOrganizationContactPerson, AddressOf OnMessageBoxRemoveContact, False, False)
    End Sub
    ''' <summary>
    ''' On Ok, the contact is deleted through the model immediately. This happens outside the save
    ''' transaction, so it is not undone by later cancelling the page. The contact is then removed
    ''' from the list and the popup view model is cleared.
    ''' </summary>
    Public Sub OnMessageBoxRemoveContact(ByVal Param As MessageBoxButtonPressedEventArgs)

        If (Param IsNot Nothing) AndAlso (Param.Result = MessageBoxResult.Ok) Then
            PageIsDirty = True
            Dim contactPersonModel As Model.OutreachOrganizationContactPerson = SelectedOutreachOrganizationContactPerson.OutreachOrganizationContactPersonModel
            m_OutreachOrganizationModel.DeleteOutreachOrganizationContactPerson(contactPersonModel)
            OutreachOrganizationContactPersons.Remove(SelectedOutreachOrganizationContactPerson)
            OutreachOrganizationContactVM = Nothing
            RaisePropertyChanged("OutreachOrganizationContactPersons")
            PostStatusMessage(StringTable.OutreachOrganization.InformationMessages.DeleteContactSuccess)
        End If

    End Sub

    ''' <summary>
    ''' Copies Monday's start, end, 24-hour, closed and enabled settings onto Tuesday through
    ''' Friday. Saturday and Sunday are left as they are. PropertyChanged is raised for each day
    ''' property after its copy, because the Tuesday to Friday setters raise none themselves.
    ''' </summary>
    Private Sub OnCopyHoursOfOperation(param As Object)
        TuesdayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        TuesdayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        TuesdayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        TuesdayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        TuesdayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("TuesdayHoursOfOperation")

        WednesdayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        WednesdayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        WednesdayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        WednesdayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        WednesdayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("WednesdayHoursOfOperation")

        ThursdayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        ThursdayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        ThursdayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        ThursdayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        ThursdayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("ThursdayHoursOfOperation")

        FridayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        FridayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        FridayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        FridayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        FridayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("FridayHoursOfOperation")

    End Sub
    ''' <summary>
    ''' Raised by the site popup's save. It merges the popup's site into the list and posts a status
    ''' message.
    ''' </summary>
    Private Sub OnOutreachOrganizationSiteSave()
        UpdateOutreachOrganizationSites()
        PostStatusMessage("Outreach Organization site saved.")
    End Sub
    ''' <summary>
    ''' If the popup edited an existing site, that site takes the selected one's position. Otherwise
    ''' it is appended. Example: for sites [S1, S2] with S2 selected, an edit gives [S1, S2'], and
    ''' an add gives [S1, S2, S3]. The page is marked dirty either way.
    ''' </summary>
    Private Sub UpdateOutreachOrganizationSites()
        If OutreachOrganizationSites Is Nothing Then
            OutreachOrganizationSites = New ObservableCollection(Of OutreachOrganizationSite)
        End If
        If m_AddEditViewOutreachOrganizationSitePopup.IsNew = False Then
            Dim index As Integer = OutreachOrganizationSites.IndexOf(SelectedOutreachOrganizationSite)
            OutreachOrganizationSites.Remove(SelectedOutreachOrganizationSite)
            OutreachOrganizationSites.Insert(index, m_AddEditViewOutreachOrganizationSitePopup.OutreachOrganizationSite)

        Else

            OutreachOrganizationSites.Add(m_AddEditViewOutreachOrganizationSitePopup.OutreachOrganizationSite)
        End If
        PageIsDirty = True
        RaisePropertyChanged("OutreachOrganizationSites")
    End Sub

    ''' <summary>
    ''' Restores the dirty flag saved when the popup opened, so opening and cancelling a popup
    ''' leaves PageIsDirty as it was.
    ''' </summary>
    Private Sub OnOutreachOrganizationSiteCancel()
        PageIsDirty = m_TempPageIsDirty
        RaisePropertyChanged("OutreachOrganizationSites")
    End Sub

    ''' <summary>
    ''' Copies a stored organization into the bound properties. It does nothing when the model ID is
    ''' 0. Setters are used for most fields, so validation and dirty flags fire. The sites
    ''' collection is rebuilt through its backing field. Clinic and agency checkboxes, and then the
    ''' weekly hours, are restored from the stored link rows and hour rows.
    ''' </summary>
    Private Sub SetValues()
        If m_OutreachOrganizationModel.ID > 0 Then
            Name = m_OutreachOrganizationModel.Name

            ' The stored type is matched by ID against the loaded lookup list, so the selector
            ' shows one of its own items. The loop stops at the first match.
            For Each OrganizationType As OutreachOrganizationType In OutreachOrganizationTypes
                If OrganizationType.ID = m_OutreachOrganizationModel.OutreachOrganizationType.ID Then
                    SelectedOutreachType = OrganizationType
                    Exit For
                End If
            Next
            WebsiteURL = m_OutreachOrganizationModel.WebsiteURL
            EmailAddress = m_OutreachOrganizationModel.EmailAddress
            IsMailingAddressDifferent = m_OutreachOrganizationModel.IsMailAddressDifferent
            ' Writes the model's lookup type ID onto the selected list item.
            SelectedOutreachType.ID = m_OutreachOrganizationModel.lkOutreachOrganizationTypeID
            ' A new address control replaces the one created in Initialize, so the print-label
            ' handler has to be attached again to the new instance.
            PhysicalAddress = New AddressControlVM(m_OutreachOrganizationModel.CurrentPhysicalAddress, AddressType.Physical, False)
            RemoveHandler PhysicalAddress.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintPhysicalAddress
            AddHandler PhysicalAddress.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintPhysicalAddress

            ' The mailing address control is replaced only when the stored record marks it as
            ' different. Otherwise the empty control from the field initializer stays, together
            ' with its handler from Initialize.
            If m_OutreachOrganizationModel.IsMailAddressDifferent = True Then
                ' set Mail Address to org
                MailingAddress = New AddressControlVM(m_OutreachOrganizationModel.MailAddress, AddressType.Mailing, False)
                ' subs for print mail lbl clicked
                RemoveHandler MailingAddress.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintMailingAddress
                AddHandler MailingAddress.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintMailingAddress
            End If

            ' Each site is fetched again by ID to get its full data, which means one lookup per
            ' site. IDs that are 0 or missing become Nothing, empty phone numbers become Nothing,
            ' and a missing mailing address ID gives an empty Address. The hours are put in a new
            ' list, so adding or removing entries there does not change the fetched model's list.
            If Not (m_OutreachOrganizationModel.OutreachOrganizationSites Is Nothing) Then

                ' The backing field is assigned directly, which skips the setter's dirty flag and
                ' notification. The Add calls below reach the same collection through the property
                ' getter.
                m_OutreachOrganizationSites = New ObservableCollection(Of OutreachOrganizationSite)
                For Each outreachOrganizationSiteModel As Tormevo.Model.OutreachOrganizationSite In m_OutreachOrganizationModel.OutreachOrganizationSites
                    Dim fullOutreachOrganizationSite = Model.OutreachOrganizationSite.GetOutreachOrganizationSiteByID(outreachOrganizationSiteModel.ID)
                    OutreachOrganizationSites.Add(New OutreachOrganizationSite With {
                        .OutreachOrganizationSiteModel = outreachOrganizationSiteModel,
                        .ID = outreachOrganizationSiteModel.ID,
                        .OutreachOrganizationID = fullOutreachOrganizationSite.OutreachOrganizationID,
                        .lkOutreachOrganizationSiteTypeID = fullOutreachOrganizationSite.lkOutreachOrganizationSiteTypeID,
                        .Name = fullOutreachOrganizationSite.Name,
                        .EmailAddress = fullOutreachOrganizationSite.EmailAddress,
                        .FaxNumberID = If(fullOutreachOrganizationSite.FaxNumberID.HasValue AndAlso fullOutreachOrganizationSite.FaxNumberID.Value > 0, fullOutreachOrganizationSite.FaxNumberID, Nothing),
                        .FaxNumber = If(Not fullOutreachOrganizationSite.FaxNumber Is Nothing AndAlso Not String.IsNullOrEmpty(fullOutreachOrganizationSite.FaxNumber.Number), fullOutreachOrganizationSite.FaxNumber.Number, Nothing),
                        .TelephoneNumberID = If(fullOutreachOrganizationSite.TelephoneNumberID.HasValue AndAlso fullOutreachOrganizationSite.TelephoneNumberID.Value > 0, fullOutreachOrganizationSite.TelephoneNumberID, Nothing),
                        .TelephoneNumber = If(Not fullOutreachOrganizationSite.TelephoneNumber Is Nothing AndAlso Not String.IsNullOrEmpty(fullOutreachOrganizationSite.TelephoneNumber.Number), fullOutreachOrganizationSite.TelephoneNumber.Number, Nothing),
                        .WebsiteURL = fullOutreachOrganizationSite.WebsiteURL,
                        .MailingAddressID = fullOutreachOrganizationSite.MailingAddressID,
                        .MailAddress = If(fullOutreachOrganizationSite.MailingAddressID Is Nothing, (New Address), fullOutreachOrganizationSite.MailAddress),
                        .PhysicalAddress = fullOutreachOrganizationSite.PhysicalAddress,
                        .OutreachOrganizationHoursOfOperations = New List(Of OutreachOrganizationHoursOfOperation)(fullOutreachOrganizationSite.OutreachOrganizationHoursOfOperations)
                                                     })
                Next

            End If

            ' The stored IDs are kept along with the numbers so that CopyValues can build Phone
            ' objects that update the same rows.
            If Not IsNothing(m_OutreachOrganizationModel.TelephoneNumber) Then
                TelephoneNumberID = m_OutreachOrganizationModel.TelephoneNumber.ID
                TelephoneNumber = m_OutreachOrganizationModel.TelephoneNumber.Number
            End If
            If Not IsNothing(m_OutreachOrganizationModel.FaxNumber) Then
                FaxNumberID = m_OutreachOrganizationModel.FaxNumber.ID
                FaxNumber = m_OutreachOrganizationModel.FaxNumber.Number
            End If
            ' Each stored contact is flattened into the popup view model's fields. The stored
            ' model is kept on it as well, because the edit and remove paths read
            ' OutreachOrganizationContactPersonModel.
            If Not m_OutreachOrganizationModel.OutreachOrganizationContactPersons Is Nothing Then
                For Each contact As Model.OutreachOrganizationContactPerson In m_OutreachOrganizationModel.OutreachOrganizationContactPersons
                    OutreachOrganizationContactPersons.Add(New OutreachOrganizationContactPerson With {
                                                           .ID = contact.ID,
                                                           .IsPrimary = contact.IsPrimary,
                                                           .PersonID = contact.PersonID,
                                                           .OutreachOrganizationContactPersonModel = contact,
                                                           .LastName = contact.Person.LastName,
                                                           .FirstName = contact.Person.FirstName,
                                                           .EmailAddress = contact.Person.EmailAddress,
                                                           .PhoneID = contact.PhoneID, .Phone = contact.Phone.Number,
                                                           .Title = contact.Title})
                Next
            End If

            ' Fetches every link row for the organization. Rows with a non-zero ClinicID are
            ' clinic links, because CopyValues writes ClinicID 0 for rows that link a local
            ' agency.
            Dim outreachToClinics = Model.OutreachOrganizationToClinic.GetOutreachOrganizationToClinics(m_OutreachOrganizationModel.ID, Nothing, Nothing)

            Dim outreachClinic = From o In outreachToClinics Where o.ClinicID <> 0

            ' Checks each clinic checkbox that has a stored clinic link and records it in
            ' ClinicsChecked for the agency pass below.
            For Each clinicCheckBox In AllClinicCheckBox
                If outreachClinic.Any(Function(o) o.ClinicID = clinicCheckBox.ID) Then
                    clinicCheckBox.Checked = True
                    ClinicsChecked.Add(clinicCheckBox)
                End If
            Next

            'Select the local agency list based on the clinic that is already set for the outreach organization
            Dim selectedLocalAgencies As List(Of Tormevo.Model.LocalAgency) = Clinics.Select(Function(o) o.LocalAgency).ToList

            Dim localAgencyList As New List(Of LocalAgencyCheckboxList)

            ' For each local agency, the link rows filtered by that agency are fetched, and the
            ' agency's checkbox is checked when a row names it. An agency that owns a checked
            ' clinic is expanded and flagged as having selected clinics. When the item raises
            ' PropertyChanged for IsExpanded, the handler attached by the LocalAgencies setter
            ' adds that agency's clinics to Clinics.
            For Each localAgencyItem In Me.LocalAgencies
                Dim outreachToClinicsByLA = Model.OutreachOrganizationToClinic.GetOutreachOrganizationToClinics(m_OutreachOrganizationModel.ID, localAgencyItem.ID, 0)
                If outreachToClinicsByLA.Count > 0 Then
                    For Each outreachClinicByLA In outreachToClinicsByLA
                        If outreachClinicByLA.LocalAgencyID <> 0 Then
                            If localAgencyItem.ID = outreachClinicByLA.LocalAgencyID Then
                                'Active the local agency checkbox and listBox
                                localAgencyItem.Checked = True
                            End If
                        End If

                    Next

                End If
                If ClinicsChecked.Any(Function(o) o.LocalAgency.ID = localAgencyItem.ID) Then
                    localAgencyItem.IsExpanded = True
                    localAgencyItem.HasSelectedClinics = True
                End If
                localAgencyList.Add(localAgencyItem)
            Next

            ' The list is assigned through the setter so that handlers are re-attached to every
            ' item once and LocalAgencies change notification is raised. The empty list assigned
            ' first is replaced at once.
            LocalAgencies = New List(Of LocalAgencyCheckboxList)
            LocalAgencies = localAgencyList

            ' The screen-wide 24-hour flag is set only if every stored hours row has
            ' TwentyFourHour True. With no stored rows the loop never runs and the flag stays
            ' True, so TwentyFourHours is then set for all seven days.
            Dim isTwentyFourHoursSet As Boolean = True
            For Each outreachHoursOfOperation As OutreachOrganizationHoursOfOperation In m_OutreachOrganizationModel.OutreachOrganizationHoursOfOperations
                If outreachHoursOfOperation.TwentyFourHour <> True Then
                    isTwentyFourHoursSet = False
                End If
                ' Each row is routed to its weekday object by DayOfWeek. A day that is closed or
                ' open 24 hours has HoursEnabled set to False so that its time inputs are
                ' disabled.
                Select Case outreachHoursOfOperation.DayOfWeek
                    Case VendorHoursOfOperation.DayOfWeek.Sunday
                        SundayHoursOfOperation.ID = outreachHoursOfOperation.ID
                        SundayHoursOfOperation.Closed = outreachHoursOfOperation.Closed
                        SundayHoursOfOperation.TwentyFourHours = outreachHoursOfOperation.TwentyFourHour
                        SundayHoursOfOperation.StartTimeHour = If(outreachHoursOfOperation.StartTime Is Nothing, Nothing, outreachHoursOfOperation.StartTime)
                        SundayHoursOfOperation.EndTimeHour = If(outreachHoursOfOperation.EndTime Is Nothing, Nothing, outreachHoursOfOperation.EndTime)
                        If SundayHoursOfOperation.Closed Or SundayHoursOfOperation.TwentyFourHours Then
                            SundayHoursOfOperation.HoursEnabled = False
                        End If

                    Case VendorHoursOfOperation.DayOfWeek.Monday
                        MondayHoursOfOperation.ID = outreachHoursOfOperation.ID
                        MondayHoursOfOperation.Closed = outreachHoursOfOperation.Closed
                        MondayHoursOfOperation.TwentyFourHours = outreachHoursOfOperation.TwentyFourHour
                        MondayHoursOfOperation.StartTimeHour = If(outreachHoursOfOperation.StartTime Is Nothing, Nothing, outreachHoursOfOperation.StartTime)
                        MondayHoursOfOperation.EndTimeHour = If(outreachHoursOfOperation.EndTime Is Nothing, Nothing, outreachHoursOfOperation.EndTime)
                        If MondayHoursOfOperation.Closed Or MondayHoursOfOperation.TwentyFourHours Then
                            MondayHoursOfOperation.HoursEnabled = False
                        End If
                    Case VendorHoursOfOperation.DayOfWeek.Tuesday
                        TuesdayHoursOfOperation.ID = outreachHoursOfOperation.ID
                        TuesdayHoursOfOperation.Closed = outreachHoursOfOperation.Closed
                        TuesdayHoursOfOperation.TwentyFourHours = outreachHoursOfOperation.TwentyFourHour
                        TuesdayHoursOfOperation.StartTimeHour = If(outreachHoursOfOperation.StartTime Is Nothing, Nothing, outreachHoursOfOperation.StartTime)
                        TuesdayHoursOfOperation.EndTimeHour = If(outreachHoursOfOperation.EndTime Is Nothing, Nothing, outreachHoursOfOperation.EndTime)
                        If TuesdayHoursOfOperation.Closed Or TuesdayHoursOfOperation.TwentyFourHours Then
                            TuesdayHoursOfOperation.HoursEnabled = False
                        End If

                    Case VendorHoursOfOperation.DayOfWeek.Wednesday
                        WednesdayHoursOfOperation.ID = outreachHoursOfOperation.ID
                        WednesdayHoursOfOperation.Closed = outreachHoursOfOperation.Closed
                        WednesdayHoursOfOperation.TwentyFourHours = outreachHoursOfOperation.TwentyFourHour
                        WednesdayHoursOfOperation.StartTimeHour = If(outreachHoursOfOperation.StartTime Is Nothing, Nothing, outreachHoursOfOperation.StartTime)
                        WednesdayHoursOfOperation.EndTimeHour = If(outreachHoursOfOperation.EndTime Is Nothing, Nothing, outreachHoursOfOperation.EndTime)
                        If WednesdayHoursOfOperation.Closed Or WednesdayHoursOfOperation.TwentyFourHours Then
                            WednesdayHoursOfOperation.HoursEnabled = False
                        End If
                    Case VendorHoursOfOperation.DayOfWeek.Thursday
                        ThursdayHoursOfOperation.ID = outreachHoursOfOperation.ID
                        ThursdayHoursOfOperation.Closed = outreachHoursOfOperation.Closed
                        ThursdayHoursOfOperation.TwentyFourHours = outreachHoursOfOperation.TwentyFourHour
                        ThursdayHoursOfOperation.StartTimeHour = If(outreachHoursOfOperation.StartTime Is Nothing, Nothing, outreachHoursOfOperation.StartTime)
                        ThursdayHoursOfOperation.EndTimeHour = If(outreachHoursOfOperation.EndTime Is Nothing, Nothing, outreachHoursOfOperation.EndTime)
                        If ThursdayHoursOfOperation.Closed Or ThursdayHoursOfOperation.TwentyFourHours Then
                            ThursdayHoursOfOperation.HoursEnabled = False
                        End If
                    Case VendorHoursOfOperation.DayOfWeek.Friday
                        FridayHoursOfOperation.ID = outreachHoursOfOperation.ID
                        FridayHoursOfOperation.Closed = outreachHoursOfOperation.Closed
                        FridayHoursOfOperation.TwentyFourHours = outreachHoursOfOperation.TwentyFourHour
                        FridayHoursOfOperation.StartTimeHour = If(outreachHoursOfOperation.StartTime Is Nothing, Nothing, outreachHoursOfOperation.StartTime)
                        FridayHoursOfOperation.EndTimeHour = If(outreachHoursOfOperation.EndTime Is Nothing, Nothing, outreachHoursOfOperation.EndTime)
                        If FridayHoursOfOperation.Closed Or FridayHoursOfOperation.TwentyFourHours Then
                            FridayHoursOfOperation.HoursEnabled = False
                        End If
                    Case VendorHoursOfOperation.DayOfWeek.Saturday
                        SaturdayHoursOfOperation.ID = outreachHoursOfOperation.ID
                        SaturdayHoursOfOperation.Closed = outreachHoursOfOperation.Closed
                        SaturdayHoursOfOperation.TwentyFourHours = outreachHoursOfOperation.TwentyFourHour
                        SaturdayHoursOfOperation.StartTimeHour = If(outreachHoursOfOperation.StartTime Is Nothing, Nothing, outreachHoursOfOperation.StartTime)
                        SaturdayHoursOfOperation.EndTimeHour = If(outreachHoursOfOperation.EndTime Is Nothing, Nothing, outreachHoursOfOperation.EndTime)
                        If SaturdayHoursOfOperation.Closed Or SaturdayHoursOfOperation.TwentyFourHours Then
                            SaturdayHoursOfOperation.HoursEnabled = False
                        End If

                End Select

            Next
            ' Setting the property to True also forces every day to open 24 hours and not closed,
            ' as the TwentyFourHours setter does.
            If isTwentyFourHoursSet Then
                TwentyFourHours = True
            End If
        End If
        ' Enables error listening at the end of loading. Initialize has already set it.
        Me.ListenforErrorChanges = True
    End Sub


    ''' <summary>
    ''' Maps the bound properties onto the model just before it is written. It fills the link lists
    ''' and the seven hours rows that OnThreadedSave passes to InsertOrUpdateOutreachOrganization. A
    ''' model with ID 0 is replaced by a new instance before any values are copied.
    ''' </summary>
    Private Sub CopyValues()
        If m_OutreachOrganizationModel.ID = 0 Then
            m_OutreachOrganizationModel = New Model.OutreachOrganization
        End If
        m_OutreachOrganizationModel.Name = Name
        m_OutreachOrganizationModel.Comments = Comments
        m_OutreachOrganizationModel.OutreachOrganizationType = SelectedOutreachType

        m_OutreachOrganizationModel.WebsiteURL = WebsiteURL
        m_OutreachOrganizationModel.EmailAddress = EmailAddress
        m_OutreachOrganizationModel.IsMailAddressDifferent = (IsMailingAddressDifferent) AndAlso (IsMailingAddressDifferent)
        m_OutreachOrganizationModel.lkOutreachOrganizationTypeID = SelectedOutreachType.ID

        m_OutreachOrganizationModel.CurrentPhysicalAddress = PhysicalAddress.Address

        ' When the flag is off, the model's flag is cleared. When it is on, the mailing address is
        ' copied only if its first street line is not Nothing. An empty string still counts as
        ' present here.
        If (IsMailingAddressDifferent = False) Then
            m_OutreachOrganizationModel.IsMailAddressDifferent = False
        Else
            If IsNothing(MailingAddress.StreetAddress1) = False Then
                m_OutreachOrganizationModel.IsMailAddressDifferent = True
                m_OutreachOrganizationModel.MailAddress = MailingAddress.Address
                m_OutreachOrganizationModel.MailingAddressID = MailingAddress.Address.ID

            End If
        End If


        ' Each checked local agency adds one link row with ClinicID 0. This marks agency-level
        ' links, which SetValues tells apart from clinic links. The rows are appended to the list
        ' on every call.
        If LocalAgencies.Count > 0 Then
            For Each LocalAgencySelected In LocalAgencies

                If LocalAgencySelected.Checked Then
                    m_OutreachToLocalAgencies.Add(New OutreachOrganizationToClinic() With {
                                                  .LocalAgencyID = LocalAgencySelected.ID,
                                                  .StateAgencyID = LocalAgencySelected.StateAgency.ID,
                                                  .ClinicID = 0
                                                  })
                End If

            Next
        End If

        ' Reads the Checked flags from AllClinicCheckBox and not from the visible Clinics list.
        ' Clinics under collapsed agencies are therefore still saved, because OnUpdateClinic keeps
        ' their Checked state when it hides them.
        If AllClinicCheckBox.Count > 0 Then

            Dim clinicCheckedList = From o In AllClinicCheckBox Where o.Checked


            For Each checkedClinic In clinicCheckedList
                m_OutreachToClinics.Add(New OutreachOrganizationToClinic With {
                                        .ClinicID = checkedClinic.ID,
                                        .LocalAgencyID = checkedClinic.LocalAgency.ID,
                                        .StateAgencyID = checkedClinic.LocalAgency.StateAgencyID
                                        })
            Next

        End If

        ' Len returns 0 for Nothing, so both a Nothing and an empty number clear the phone from
        ' the model. The telephone uses type ID 2 and the fax below uses type ID 5, set on both
        ' lkPhoneTypeID and PhoneTypeID.
        If Len(TelephoneNumber) > 0 Then
            m_OutreachOrganizationModel.TelephoneNumber = New Phone With {.ID = TelephoneNumberID,
                                          .Number = TelephoneNumber,
                                          .Family = Nothing,
                                          .lkPhoneTypeID = 2,
                                          .PhoneTypeID = 2}
        Else
            m_OutreachOrganizationModel.TelephoneNumber = Nothing
        End If

        If Len(FaxNumber) > 0 Then
            m_OutreachOrganizationModel.FaxNumber = New Phone With {.ID = FaxNumberID,
                                          .Number = FaxNumber,
                                          .Family = Nothing,
                                          .lkPhoneTypeID = 5,
                                          .PhoneTypeID = 5}
        Else
            m_OutreachOrganizationModel.FaxNumber = Nothing
        End If
        ' The hours list is cleared and refilled with one row per day from Sunday to Saturday.
        ' Each row keeps the day's stored ID so that it updates in place. Only whole hours are
        ' kept from each TimeSpan. For example, a start of 8:30 is saved as 8 and an end of 17:45
        ' as 17. A day with no time leaves that field at its default.
        m_OutreachOrganizationHoursOfOperations.Clear()
        Dim outreachOrganizationHoursOfOperation As New OutreachOrganizationHoursOfOperation
        outreachOrganizationHoursOfOperation.ID = SundayHoursOfOperation.ID
        ' The model ID is 0 here for a new organization. The hours rows get their real parent ID
        ' only through InsertOrUpdateOutreachOrganization.
        outreachOrganizationHoursOfOperation.OutreachOrganizationID = m_OutreachOrganizationModel.ID
        outreachOrganizationHoursOfOperation.TwentyFourHour = SundayHoursOfOperation.TwentyFourHours
        outreachOrganizationHoursOfOperation.DayOfWeek = VendorHoursOfOperation.DayOfWeek.Sunday
        outreachOrganizationHoursOfOperation.Closed = SundayHoursOfOperation.Closed
        If Not IsNothing(SundayHoursOfOperation.StartTime) Then
            outreachOrganizationHoursOfOperation.StartTime = CShort(SundayHoursOfOperation.StartTime.Value.Hours)
        End If
        If Not IsNothing(SundayHoursOfOperation.EndTime) Then
            outreachOrganizationHoursOfOperation.EndTime = CShort(SundayHoursOfOperation.EndTime.Value.Hours)
        End If
        m_OutreachOrganizationHoursOfOperations.Add(outreachOrganizationHoursOfOperation)

        outreachOrganizationHoursOfOperation = New OutreachOrganizationHoursOfOperation
        outreachOrganizationHoursOfOperation.ID = MondayHoursOfOperation.ID
        outreachOrganizationHoursOfOperation.OutreachOrganizationID = m_OutreachOrganizationModel.ID
        outreachOrganizationHoursOfOperation.TwentyFourHour = MondayHoursOfOperation.TwentyFourHours
        outreachOrganizationHoursOfOperation.DayOfWeek = VendorHoursOfOperation.DayOfWeek.Monday
        outreachOrganizationHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        If Not IsNothing(MondayHoursOfOperation.StartTime) Then
            outreachOrganizationHoursOfOperation.StartTime = CShort(MondayHoursOfOperation.StartTime.Value.Hours)
        End If
        If Not IsNothing(MondayHoursOfOperation.EndTime) Then
            outreachOrganizationHoursOfOperation.EndTime = CType(MondayHoursOfOperation.EndTime.Value.Hours, Short)
        End If
        m_OutreachOrganizationHoursOfOperations.Add(outreachOrganizationHoursOfOperation)

        outreachOrganizationHoursOfOperation = New OutreachOrganizationHoursOfOperation
        outreachOrganizationHoursOfOperation.ID = TuesdayHoursOfOperation.ID
        outreachOrganizationHoursOfOperation.OutreachOrganizationID = m_OutreachOrganizationModel.ID
        outreachOrganizationHoursOfOperation.TwentyFourHour = TuesdayHoursOfOperation.TwentyFourHours
        outreachOrganizationHoursOfOperation.DayOfWeek = VendorHoursOfOperation.DayOfWeek.Tuesday
        outreachOrganizationHoursOfOperation.Closed = TuesdayHoursOfOperation.Closed
        If Not IsNothing(TuesdayHoursOfOperation.StartTime) Then
            outreachOrganizationHoursOfOperation.StartTime = CShort(TuesdayHoursOfOperation.StartTime.Value.Hours)
        End If
        If Not IsNothing(TuesdayHoursOfOperation.EndTime) Then
            outreachOrganizationHoursOfOperation.EndTime = CType(TuesdayHoursOfOperation.EndTime.Value.Hours, Short)
        End If
        m_OutreachOrganizationHoursOfOperations.Add(outreachOrganizationHoursOfOperation)

        outreachOrganizationHoursOfOperation = New OutreachOrganizationHoursOfOperation
        outreachOrganizationHoursOfOperation.ID = WednesdayHoursOfOperation.ID
        outreachOrganizationHoursOfOperation.OutreachOrganizationID = m_OutreachOrganizationModel.ID
        outreachOrganizationHoursOfOperation.TwentyFourHour = WednesdayHoursOfOperation.TwentyFourHours
        outreachOrganizationHoursOfOperation.DayOfWeek = VendorHoursOfOperation.DayOfWeek.Wednesday
        outreachOrganizationHoursOfOperation.Closed = WednesdayHoursOfOperation.Closed
        If Not IsNothing(WednesdayHoursOfOperation.StartTime) Then
            outreachOrganizationHoursOfOperation.StartTime = CShort(WednesdayHoursOfOperation.StartTime.Value.Hours)
        End If
        If Not IsNothing(WednesdayHoursOfOperation.EndTime) Then
            outreachOrganizationHoursOfOperation.EndTime = CType(WednesdayHoursOfOperation.EndTime.Value.Hours, Short)
        End If
        m_OutreachOrganizationHoursOfOperations.Add(outreachOrganizationHoursOfOperation)

        outreachOrganizationHoursOfOperation = New OutreachOrganizationHoursOfOperation
        outreachOrganizationHoursOfOperation.ID = ThursdayHoursOfOperation.ID
        outreachOrganizationHoursOfOperation.OutreachOrganizationID = m_OutreachOrganizationModel.ID
        outreachOrganizationHoursOfOperation.TwentyFourHour = ThursdayHoursOfOperation.TwentyFourHours
        outreachOrganizationHoursOfOperation.DayOfWeek = VendorHoursOfOperation.DayOfWeek.Thursday
        outreachOrganizationHoursOfOperation.Closed = ThursdayHoursOfOperation.Closed
        If Not IsNothing(ThursdayHoursOfOperation.StartTime) Then
            outreachOrganizationHoursOfOperation.StartTime = CShort(ThursdayHoursOfOperation.StartTime.Value.Hours)
        End If
        If Not IsNothing(ThursdayHoursOfOperation.EndTime) Then
            outreachOrganizationHoursOfOperation.EndTime = CType(ThursdayHoursOfOperation.EndTime.Value.Hours, Short)
        End If
        m_OutreachOrganizationHoursOfOperations.Add(outreachOrganizationHoursOfOperation)

        outreachOrganizationHoursOfOperation = New OutreachOrganizationHoursOfOperation
        outreachOrganizationHoursOfOperation.ID = FridayHoursOfOperation.ID
        outreachOrganizationHoursOfOperation.OutreachOrganizationID = m_OutreachOrganizationModel.ID
        outreachOrganizationHoursOfOperation.TwentyFourHour = FridayHoursOfOperation.TwentyFourHours
        outreachOrganizationHoursOfOperation.DayOfWeek = VendorHoursOfOperation.DayOfWeek.Friday
        outreachOrganizationHoursOfOperation.Closed = FridayHoursOfOperation.Closed
        If Not IsNothing(FridayHoursOfOperation.StartTime) Then
            outreachOrganizationHoursOfOperation.StartTime = CShort(FridayHoursOfOperation.StartTime.Value.Hours)
        End If
        If Not IsNothing(FridayHoursOfOperation.EndTime) Then
            outreachOrganizationHoursOfOperation.EndTime = CType(FridayHoursOfOperation.EndTime.Value.Hours, Short)
        End If
        m_OutreachOrganizationHoursOfOperations.Add(outreachOrganizationHoursOfOperation)

        outreachOrganizationHoursOfOperation = New OutreachOrganizationHoursOfOperation
        outreachOrganizationHoursOfOperation.ID = SaturdayHoursOfOperation.ID
        outreachOrganizationHoursOfOperation.OutreachOrganizationID = m_OutreachOrganizationModel.ID
        outreachOrganizationHoursOfOperation.TwentyFourHour = SaturdayHoursOfOperation.TwentyFourHours
        outreachOrganizationHoursOfOperation.DayOfWeek = VendorHoursOfOperation.DayOfWeek.Saturday
        outreachOrganizationHoursOfOperation.Closed = SaturdayHoursOfOperation.Closed
        If Not IsNothing(SaturdayHoursOfOperation.StartTime) Then
            outreachOrganizationHoursOfOperation.StartTime = CShort(SaturdayHoursOfOperation.StartTime.Value.Hours)
        End If
        If Not IsNothing(SaturdayHoursOfOperation.EndTime) Then
            outreachOrganizationHoursOfOperation.EndTime = CType(SaturdayHoursOfOperation.EndTime.Value.Hours, Short)
        End If
        m_OutreachOrganizationHoursOfOperations.Add(outreachOrganizationHoursOfOperation)
        ' Leaves the page dirty. OnThreadedSave sets it back to False only after the writes
        ' succeed.
        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Each change clears and re-runs the Name check, so the error appears and disappears as the
    ''' user types. It also marks the page dirty.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            ClearValidationErrors("Name")
            m_Name = value
            Validate("Name")
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property


    ''' <summary>
    ''' The setter marks the page dirty even when called from Initialize to load the lookup list.
    ''' </summary>
    Public Property OutreachOrganizationTypes() As IList(Of OutreachOrganizationType)
        Get
            Return Me.m_OutreachOrganizationTypes
        End Get
        Set(value As IList(Of OutreachOrganizationType))
            Me.m_OutreachOrganizationTypes = value
            Me.PageIsDirty = True
            RaisePropertyChanged("OutreachOrganizationTypes")
        End Set
    End Property
    ''' <summary>
    ''' The validation run here flags a selection that is Nothing or has ID 0.
    ''' </summary>
    Public Property SelectedOutreachType As OutreachOrganizationType
        Get
            Return Me.m_SelectedOutreachType
        End Get
        Set(value As OutreachOrganizationType)
            Me.m_SelectedOutreachType = value
            Me.PageIsDirty = True
            Validate("SelectedOutreachType")
            RaisePropertyChanged("SelectedOutreachType")
        End Set
    End Property
    Public Property OutreachOrganizationContactPersons() As ObservableCollection(Of OutreachOrganizationContactPerson)
        Get
            Return Me.m_OutreachOrganizationContactPersons
        End Get
        Set(value As ObservableCollection(Of OutreachOrganizationContactPerson))
            Me.m_OutreachOrganizationContactPersons = value
            Me.PageIsDirty = True
            RaisePropertyChanged("OutreachOrganizationContactPersons")
        End Set
    End Property
    Public Property SelectedOutreachOrganizationContactPerson As OutreachOrganizationContactPerson
        Get
            Return Me.m_SelectedOutreachOrganizationContactPerson
        End Get
        Set(value As OutreachOrganizationContactPerson)
            Me.m_SelectedOutreachOrganizationContactPerson = value
            RaisePropertyChanged("SelectedOutreachOrganizationContactPerson")
        End Set
    End Property
    ''' <summary>
    ''' The setter does not move the print-label handler to the new control. Code that replaces the
    ''' control, such as SetValues, has to remove and add OnPrintPhysicalAddress itself.
    ''' </summary>
    Public Property PhysicalAddress As AddressControlVM
        Get
            Return Me.m_PhysicalAddress
        End Get
        Set(value As AddressControlVM)
            Me.m_PhysicalAddress = value
            PageIsDirty = True
            RaisePropertyChanged("PhysicalAddress")
        End Set
    End Property
    Public Property MailingAddress As AddressControlVM
        Get
            Return Me.m_MailingAddress
        End Get
        Set(value As AddressControlVM)
            Me.m_MailingAddress = value
            PageIsDirty = True
            RaisePropertyChanged("MailingAddress")
        End Set
    End Property
    Public Property IsMailingAddressDifferent() As Boolean
        Get
            Return Me.m_IsMailingAddressDifferent

        End Get

        Set(value As Boolean)
            Me.m_IsMailingAddressDifferent = value
            PageIsDirty = True
            RaisePropertyChanged("IsMailingAddressDifferent")
        End Set
    End Property
    ''' <summary>
    ''' Validation runs on every change. An empty value passes, while any other value must pass both
    ''' the format check and the area-code check.
    ''' </summary>
    Public Property TelephoneNumber() As String
        Get
            Return m_TelephoneNumber
        End Get
        Set(value As String)
            m_TelephoneNumber = value
            PageIsDirty = True
            Validate("TelephoneNumber")
            RaisePropertyChanged("TelephoneNumber")
        End Set
    End Property
    ''' <summary>
    ''' Changing the ID raises no notification and does not mark the page dirty. It only carries the
    ''' stored row ID through to CopyValues.
    ''' </summary>
    Public Property TelephoneNumberID() As Integer
        Get
            Return m_TelephoneNumberID
        End Get
        Set(value As Integer)
            m_TelephoneNumberID = value
        End Set
    End Property
    Public Property FaxNumber() As String
        Get
            Return Me.m_FaxNumber
        End Get
        Set(value As String)
            Me.m_FaxNumber = value
            PageIsDirty = True
            Validate("FaxNumber")
            RaisePropertyChanged("FaxNumber")
        End Set
    End Property
    Public Property FaxNumberID() As Integer
        Get
            Return Me.m_FaxNumberID

        End Get

        Set(value As Integer)
            Me.m_FaxNumberID = value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Validate("EmailAddress") trims the backing field in place before checking it, so a value
    ''' with leading or trailing spaces is stored trimmed.
    ''' </summary>
    Public Property EmailAddress() As String
        Get
            Return m_EmailAddress
        End Get
        Set(value As String)
            m_EmailAddress = value
            PageIsDirty = True
            Validate("EmailAddress")
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property
    Public Property WebsiteURL() As String
        Get
            Return m_WebsiteURL
        End Get
        Set(value As String)
            m_WebsiteURL = value
            PageIsDirty = True
            Validate("WebsiteURL")
            RaisePropertyChanged("WebsiteURL")
        End Set
    End Property

    Public Property OutreachOrganizationHoursOfOperations() As List(Of OutreachOrganizationHoursOfOperation)
        Get
            Return m_OutreachOrganizationHoursOfOperations
        End Get
        Set(ByVal value As List(Of OutreachOrganizationHoursOfOperation))
            m_OutreachOrganizationHoursOfOperations = value
            PageIsDirty = True
            RaisePropertyChanged("OutreachOrganizationHoursOfOperations")
        End Set
    End Property
    Public Property OutreachOrganizationSites() As ObservableCollection(Of OutreachOrganizationSite)
        Get
            Return Me.m_OutreachOrganizationSites
        End Get
        Set(value As ObservableCollection(Of OutreachOrganizationSite))
            Me.m_OutreachOrganizationSites = value
            PageIsDirty = True
            RaisePropertyChanged("OutreachOrganizationSites")
        End Set
    End Property

    ''' <summary>
    ''' No change notification is raised. The edit, delete and add commands write this value
    ''' directly, and UpdateOutreachOrganizationSites reads it to find the row to replace.
    ''' </summary>
    Public Property SelectedOutreachOrganizationSite() As OutreachOrganizationSite
        Get
            Return m_SelectedOutreachOrganizationSite
        End Get
        Set(value As OutreachOrganizationSite)
            m_SelectedOutreachOrganizationSite = value
        End Set
    End Property


    Public Property AddEditViewOutreachOrganizationSitePopup() As AddEditViewOutreachOrganizationSitePopup
        Get
            Return Me.m_AddEditViewOutreachOrganizationSitePopup

        End Get

        Set(value As AddEditViewOutreachOrganizationSitePopup)
            Me.m_AddEditViewOutreachOrganizationSitePopup = value
            RaisePropertyChanged("AddEditViewOutreachOrganizationSitePopup")
        End Set
    End Property


    ''' <summary>
    ''' Replacing the contact popup view model marks the page dirty, including when it is set to
    ''' Nothing after a contact is removed.
    ''' </summary>
    Public Property OutreachOrganizationContactVM() As OutreachOrganizationContactPerson
        Get
            Return Me.m_OutreachOrganizationContactVM
        End Get
        Set(value As OutreachOrganizationContactPerson)
            Me.m_OutreachOrganizationContactVM = value
            PageIsDirty = True
            RaisePropertyChanged("OutreachOrganizationContactVM")
        End Set
    End Property
    ''' <summary>
    ''' Raises change notifications for both IsRequired and IsActuallyRequired on every set, whether
    ''' or not the value changed.
    ''' </summary>
    Public Property IsRequired As Boolean
        Get
            Return Me.m_IsRequired
        End Get
        Set(ByVal value As Boolean)

            Dim IsRaisePropertyChanged As Boolean = False
            If Me.m_IsRequired <> value Then
                IsRaisePropertyChanged = True
            End If


            Me.m_IsRequired = value

            Me.RaisePropertyChanged("IsRequired", "IsActuallyRequired")
        End Set
    End Property
    ''' <summary>
    ''' Mirrors IsRequired. Validate() raises this name when validation fails, so bindings that show
    ''' required markers refresh.
    ''' </summary>
    Public ReadOnly Property IsActuallyRequired() As Boolean
        Get
            Return Me.m_IsRequired
        End Get
    End Property
    Public Property PrintLabels As PrintLabels
        Get
            Return Me.m_PrintLabelsPopup

        End Get
        Set(ByVal value As PrintLabels)
            Me.m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property
    ''' <summary>
    ''' True sets all seven days to open 24 hours and not closed. False clears only each day's
    ''' 24-hour flag and leaves Closed and the times unchanged. The setter raises no PropertyChanged
    ''' for itself.
    ''' </summary>
    Public Property TwentyFourHours() As Boolean
        Get

            Return m_TwentyFourHours
        End Get

        Set(ByVal value As Boolean)
            m_TwentyFourHours = value
            Me.PageIsDirty = True
            If value Then
                MondayHoursOfOperation.Closed = False
                MondayHoursOfOperation.TwentyFourHours = True

                TuesdayHoursOfOperation.Closed = False
                TuesdayHoursOfOperation.TwentyFourHours = True

                WednesdayHoursOfOperation.Closed = False
                WednesdayHoursOfOperation.TwentyFourHours = True

                ThursdayHoursOfOperation.Closed = False
                ThursdayHoursOfOperation.TwentyFourHours = True

                FridayHoursOfOperation.Closed = False
                FridayHoursOfOperation.TwentyFourHours = True

                SaturdayHoursOfOperation.Closed = False
                SaturdayHoursOfOperation.TwentyFourHours = True

                SundayHoursOfOperation.Closed = False
                SundayHoursOfOperation.TwentyFourHours = True


            Else
                MondayHoursOfOperation.TwentyFourHours = False
                TuesdayHoursOfOperation.TwentyFourHours = False
                WednesdayHoursOfOperation.TwentyFourHours = False
                ThursdayHoursOfOperation.TwentyFourHours = False
                FridayHoursOfOperation.TwentyFourHours = False
                SaturdayHoursOfOperation.TwentyFourHours = False
                SundayHoursOfOperation.TwentyFourHours = False
            End If

        End Set
    End Property

    ''' <summary>
    ''' Stored and marks the page dirty. No other code in the class reads it.
    ''' </summary>
    Public Property TwentyFourHoursEnabled() As Boolean
        Get
            Return m_TwentyFourHoursEnabled
        End Get
        Set(ByVal value As Boolean)
            m_TwentyFourHoursEnabled = value
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Assigning a new day object attaches the hours handler to it, so that its StartTime and
    ''' EndTime edits keep triggering validation.
    ''' </summary>
    Public Property SundayHoursOfOperation() As VendorHoursOfOperation
        Get
            Return m_SundayHoursOfOperation
        End Get
        Set(ByVal value As VendorHoursOfOperation)
            m_SundayHoursOfOperation = value
            AddHandler value.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
            RaisePropertyChanged("SundayHoursOfOperation")
            PageIsDirty = True
        End Set
    End Property
    Public Property MondayHoursOfOperation() As VendorHoursOfOperation
        Get
            Return m_MondayHoursOfOperation
        End Get
        Set(ByVal value As VendorHoursOfOperation)
            m_MondayHoursOfOperation = value
            AddHandler value.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
            PageIsDirty = True
            RaisePropertyChanged("MondayHoursOfOperation")
        End Set
    End Property
    ''' <summary>
    ''' Unlike Sunday and Monday, the Tuesday to Saturday setters raise no PropertyChanged.
    ''' OnCopyHoursOfOperation raises those names itself after changing their fields.
    ''' </summary>
    Public Property TuesdayHoursOfOperation() As VendorHoursOfOperation
        Get
            Return m_TuesdayHoursOfOperation
        End Get
        Set(ByVal value As VendorHoursOfOperation)
            m_TuesdayHoursOfOperation = value
            AddHandler value.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
            PageIsDirty = True
        End Set
    End Property
    Public Property WednesdayHoursOfOperation() As VendorHoursOfOperation
        Get
            Return m_WednesdayHoursOfOperation
        End Get
        Set(ByVal value As VendorHoursOfOperation)
            m_WednesdayHoursOfOperation = value
            AddHandler value.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
            PageIsDirty = True
        End Set
    End Property
    Public Property ThursdayHoursOfOperation() As VendorHoursOfOperation
        Get
            Return m_ThursdayHoursOfOperation
        End Get
        Set(ByVal value As VendorHoursOfOperation)
            m_ThursdayHoursOfOperation = value
            AddHandler value.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
            PageIsDirty = True
        End Set
    End Property
    Public Property FridayHoursOfOperation() As VendorHoursOfOperation
        Get
            Return m_FridayHoursOfOperation
        End Get
        Set(ByVal value As VendorHoursOfOperation)
            m_FridayHoursOfOperation = value
            AddHandler value.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
            PageIsDirty = True
        End Set
    End Property
    Public Property SaturdayHoursOfOperation() As VendorHoursOfOperation
        Get
            Return m_SaturdayHoursOfOperation
        End Get
        Set(ByVal value As VendorHoursOfOperation)
            m_SaturdayHoursOfOperation = value
            AddHandler value.PropertyChanged, AddressOf HoursOfOperationPropertyChanged
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Set True whenever the selected access level differs from the default location context.
    ''' CheckDefaultState resets it to False only when the state level is both the default and
    ''' selected for the default state agency.
    ''' </summary>
    Public Property IsDefaultLocationNotSetOrChanged As Boolean
        Get
            Return m_IsDefaultLocationNotSetOrChanged
        End Get
        Set(value As Boolean)
            m_IsDefaultLocationNotSetOrChanged = value
            RaisePropertyChanged("IsDefaultLocationNotSetOrChanged")
        End Set
    End Property

    Public Property DefaultLocationContext As LocationContext
        Get
            Return m_DefaultLocationContext
        End Get
        Set(value As LocationContext)
            m_DefaultLocationContext = value
        End Set
    End Property


    ''' <summary>
    ''' Loads the shared location lists on first use. All three Shared lists are filled together by
    ''' GetAllWorkLocationsForUser.
    ''' </summary>
    Public ReadOnly Property StateAgencies As List(Of StateAgencyVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If

            Return m_AllStateAgenciesForUser
        End Get
    End Property



    ''' <summary>
    ''' Removing and then re-adding the handler for each item keeps exactly one subscription per
    ''' item, even when a list that was already wired is assigned again. Expanding or collapsing an
    ''' item then adds or removes its clinics through OnUpdateClinic.
    ''' </summary>
    Public Property LocalAgencies() As List(Of LocalAgencyCheckboxList)
        Get
            Return Me.m_LocalAgencies
        End Get
        Set(value As List(Of LocalAgencyCheckboxList))
            Me.m_LocalAgencies = value
            If Not IsNothing(Me.m_LocalAgencies) Then
                For Each localAgencyItem In Me.m_LocalAgencies
                    RemoveHandler localAgencyItem.PropertyChanged, AddressOf LocalAgencyExpandListPropertyChanged
                Next
                For Each localAgencyItem In Me.m_LocalAgencies
                    AddHandler localAgencyItem.PropertyChanged, AddressOf LocalAgencyExpandListPropertyChanged
                Next

            End If
            Me.PageIsDirty = True
            RaisePropertyChanged("LocalAgencies")
        End Set
    End Property
    ''' <summary>
    ''' Created empty on first read, so callers never receive Nothing.
    ''' </summary>
    Public Property LocalAgencyChecked() As List(Of LocalAgencyCheckboxList)
        Get
            If IsNothing(Me.m_LocalAgencyChecked) Then
                m_LocalAgencyChecked = New List(Of LocalAgencyCheckboxList)
            End If

            Return m_LocalAgencyChecked
        End Get
        Set(value As List(Of LocalAgencyCheckboxList))
            Me.m_LocalAgencyChecked = value
            Me.PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Created empty on first read. It holds only the clinic checkboxes of expanded local agencies,
    ''' added and removed by OnUpdateClinic.
    ''' </summary>
    Public Property Clinics() As ObservableCollection(Of ClinicCheckboxList)
        Get
            If IsNothing(Me.m_Clinics) Then
                m_Clinics = New ObservableCollection(Of ClinicCheckboxList)
            End If

            Return Me.m_Clinics
        End Get
        Set(value As ObservableCollection(Of ClinicCheckboxList))
            Me.m_Clinics = value
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("Clinics")
        End Set
    End Property

    ''' <summary>
    ''' Created empty on first read. SetValues adds the clinics that have stored links.
    ''' </summary>
    Public Property ClinicsChecked() As List(Of ClinicCheckboxList)
        Get
            If IsNothing(Me.m_ClinicsChecked) Then
                m_ClinicsChecked = New List(Of ClinicCheckboxList)
            End If

            Return m_ClinicsChecked
        End Get
        Set(value As List(Of ClinicCheckboxList))
            Me.m_ClinicsChecked = value
            Me.PageIsDirty = True
        End Set
    End Property
    Public Property UpdateDefaultLocation() As Boolean
        Get
            Return m_UpdateDefaultLocation

        End Get

        Set(ByVal value As Boolean)
            m_UpdateDefaultLocation = value
        End Set
    End Property


    ''' <summary>
    ''' Checks the state-agency list to decide whether to load, because GetAllWorkLocationsForUser
    ''' fills the state, local-agency and clinic lists in one call.
    ''' </summary>
    Public ReadOnly Property AllLocalAgenciesForUser() As List(Of LocalAgencyVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllLocalAgenciesForUser
        End Get

    End Property
    Public ReadOnly Property AllClinicsForUser() As List(Of ClinicVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllWorkLocationsForUser()
            End If
            Return m_AllClinicsForUser
        End Get

    End Property
    ''' <summary>
    ''' Created empty on first read. ConvertToClinicLocation appends to it, so every call adds
    ''' another checkbox for each clinic it is given.
    ''' </summary>
    Public Property AllClinicCheckBox() As List(Of ClinicCheckboxList)
        Get
            If IsNothing(Me.m_AllClinicCheckBox) Then
                m_AllClinicCheckBox = New List(Of ClinicCheckboxList)
            End If

            Return Me.m_AllClinicCheckBox
        End Get
        Set(value As List(Of ClinicCheckboxList))
            Me.m_AllClinicCheckBox = value
            Me.PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' A non-null value clears the state-agency error and narrows LocalAgencies to that agency's
    ''' local agencies. It then recomputes state-level access, picks a default access level and
    ''' rechecks the default. Nothing clears the dependent fields directly, bypassing their setters,
    ''' and turns off state-level access. InitializeSwitchClinic writes the backing field directly,
    ''' so none of this runs during construction.
    ''' </summary>
    Public Property SelectedStateAgency() As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(ByVal value As StateAgencyVM)
            m_SelectedStateAgency = value

            If m_SelectedStateAgency IsNot Nothing Then
                ClearValidationErrors("SelectedStateAgency")
                CheckValidationSummaryVisibility()
                ' The local agency choices are narrowed to this state agency.
                Dim selectedStateAgencyID As Integer = m_SelectedStateAgency.StateAgency.ID
                ' DONE BETTERY BUT IF THIS FAILS THAN REALIZE THAT LCOATIONS FOR SELECT BOXES COME FROM THE SELECTEDITEM THAT IS DRIVE OFF THE LOACTION CONTROL
                ' THAT WHY I INTRODUCED THE IsStateAgencyLevelAccessSelected PROPERTY
                LocalAgencies = ConvertToLocalAgencyLocation(m_AllLocalAgenciesForUser.Where(Function(_LocalAgency) _LocalAgency.LocalAgency.StateAgencyID = selectedStateAgencyID).Distinct.ToList)
                ' Access depends on whether the agency's ID is in the special-access list. Setting
                ' it False also clears the state-level selection through the
                ' HasStateAgencyLevelAccess setter.
                HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(Me.m_SelectedStateAgency.StateAgency.ID)
                SetLocationAccessLevel()
                CheckDefaultState()

            Else
                m_LocalAgencies = Nothing
                m_SelectedLocalAgency = Nothing
                m_Clinics = Nothing
                m_SelectedClinic = Nothing
                HasStateAgencyLevelAccess = False
                RaisePropertyChanged("Clinics")
                RaisePropertyChanged("SelectedClinic")
            End If
            RaisePropertyChanged("SelectedStateAgency", "SelectedLocalAgency", "LocalAgencies")

        End Set
    End Property
    Public ReadOnly Property IsOKVisible() As Boolean
        Get
            Return (m_IsOKVisible)
        End Get
    End Property

    Public ReadOnly Property IsCancelVisible() As Boolean
        Get
            Return (m_IsCancelVisible)
        End Get
    End Property
    Public ReadOnly Property IsGeneric1Visible() As Boolean
        Get
            Return (m_IsGeneric1Visible)
        End Get
    End Property
    Public ReadOnly Property SelectLocationPromptMessage() As String
        Get

            Return (m_SelectLocationPromptMessage)
        End Get
    End Property
    Public ReadOnly Property ShowSelectLocationPromptMessage() As Boolean
        Get

            Return (m_ShowSelectLocationPromptMessage)
        End Get
    End Property

    ''' <summary>
    ''' The three level flags are kept mutually exclusive. Setting one True sets the other two False
    ''' through their setters. Those nested calls pass False, so they skip the If block and do not
    ''' call back. Only the state-level setter also runs CheckDefaultState.
    ''' </summary>
    Public Property IsStateAgencyLevelAccessSelected() As Boolean
        Get
            Return (m_IsStateAgencyLevelAccessSelected)
        End Get
        Set(ByVal value As Boolean)
            m_IsStateAgencyLevelAccessSelected = value
            If value Then
                ClearValidationErrors("LocationType")
                IsLocalAgencyLevelAccessSelected = False
                IsClinicLevelAccessSelected = False
                If m_DefaultLocationContext <> LocationContext.StateLevelContext Then
                    IsDefaultLocationNotSetOrChanged = True
                End If
                CheckDefaultState()
                PageIsDirty = True
            End If
            RaisePropertyChanged("IsStateAgencyLevelAccessSelected")
        End Set
    End Property

    Public Property IsLocalAgencyLevelAccessSelected() As Boolean
        Get
            Return (m_IsLocalAgencyLevelAccessSelected)
        End Get
        Set(ByVal value As Boolean)
            m_IsLocalAgencyLevelAccessSelected = value
            If value Then
                ClearValidationErrors("LocationType")
                IsStateAgencyLevelAccessSelected = False
                IsClinicLevelAccessSelected = False
                If m_DefaultLocationContext <> LocationContext.LocalAgencyLevelContext Then
                    IsDefaultLocationNotSetOrChanged = True
                End If
                PageIsDirty = True
            End If
            RaisePropertyChanged("IsLocalAgencyLevelAccessSelected")
        End Set
    End Property

    Public Property IsClinicLevelAccessSelected() As Boolean
        Get
            Return (m_IsClinicLevelAccessSelected)
        End Get
        Set(ByVal value As Boolean)
            m_IsClinicLevelAccessSelected = value
            If value Then
                ClearValidationErrors("LocationType")
                IsLocalAgencyLevelAccessSelected = False
                IsStateAgencyLevelAccessSelected = False
                If m_DefaultLocationContext <> LocationContext.ClinicLevelContext Then
                    IsDefaultLocationNotSetOrChanged = True
                End If
                PageIsDirty = True
            End If
            RaisePropertyChanged("IsClinicLevelAccessSelected")
        End Set
    End Property

    ''' <summary>
    ''' Losing access also clears the matching level selection, so a selection never remains on a
    ''' level the user cannot use.
    ''' </summary>
    Public Property HasStateAgencyLevelAccess() As Boolean
        Get
            Return (m_HasStateAgencyLevelAccess)
        End Get
        Set(ByVal value As Boolean)
            m_HasStateAgencyLevelAccess = value
            If value = False Then IsStateAgencyLevelAccessSelected = False
            PageIsDirty = True
            RaisePropertyChanged("HasStateAgencyLevelAccess")
        End Set
    End Property

    Public Property HasLocalAgencyLevelAccess() As Boolean
        Get
            Return (m_HasLocalAgencyLevelAccess)
        End Get
        Set(ByVal value As Boolean)
            m_HasLocalAgencyLevelAccess = value
            If value = False Then IsLocalAgencyLevelAccessSelected = False
            PageIsDirty = True
            RaisePropertyChanged("HasLocalAgencyLevelAccess")
        End Set
    End Property
    Public Property HasClinicLevelAccess() As Boolean
        Get
            Return (m_HasClinicLevelAccess)
        End Get

        Set(ByVal value As Boolean)
            m_HasClinicLevelAccess = value
            If value = False Then IsClinicLevelAccessSelected = False
            PageIsDirty = True
            RaisePropertyChanged("HasClinicLevelAccess")
        End Set
    End Property


    Public ReadOnly Property IsStateAgencySelected() As Boolean
        Get
            Return m_SelectedStateAgency IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property IsClinicSelected() As Boolean
        Get
            Return m_SelectedClinic IsNot Nothing
        End Get

    End Property

    ''' <summary>
    ''' Returns 0 for a new organization until a save replaces the model with the stored one.
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return Me.m_OutreachOrganizationModel.ID
        End Get
    End Property

    ''' <summary>
    ''' Order matters. The location lists must be loaded before the default context is computed,
    ''' because that step reads the special-access IDs. The selected state agency must be known
    ''' before the local agencies can be filtered.
    ''' </summary>
    Private Sub InitializeSwitchClinic()

        ' Get LoggedIn User's list of Clinics
        GetAllWorkLocationsForUser()

        ' Set Context
        SetInitialDefaultLocationContext()
        IsDefaultLocationNotSetOrChanged = True


        ' Single requires exactly one entry in the user's state agency list with the ID of
        ' AppUser's selected state agency. It throws when there are none or more than one.
        Dim selectedStateAgencyModel As Model.StateAgency = m_AllStateAgenciesForUser.Where(Function(_SA) _SA.ID = AppUser.SelectedStateAgency.ID).Single().StateAgency
        ' The backing field is written directly, so the SelectedStateAgency setter's filtering and
        ' access logic does not run here. The local agency list is built below instead.
        m_SelectedStateAgency = New StateAgencyVM(selectedStateAgencyModel)
        HasStateAgencyLevelAccess = m_SpecialAccessStateAgencyIDsForUser.Contains(m_SelectedStateAgency.ID)
        ' Sets the flag field without clearing the other two level flags. Initialize then sets the
        ' property to True regardless of context.
        If AppUser.LocationContext = LocationContext.StateLevelContext Then
            m_IsStateAgencyLevelAccessSelected = True
        End If
        CheckDefaultState()
        ' build the local agencies list
        Dim filteredLocalAgencies As List(Of LocalAgencyVM) = (From _LocalAgency In m_AllLocalAgenciesForUser
                                                    Where _LocalAgency.LocalAgency.StateAgencyID = selectedStateAgencyModel.ID
                                                    Select _LocalAgency).Distinct.ToList()
        LocalAgencies = ConvertToLocalAgencyLocation(filteredLocalAgencies)

    End Sub
    ''' <summary>
    ''' Creates the lists empty and passes them to AppUser.GetWorkLocationListsForUser. The same
    ''' instances are then read afterwards, both stored on the logged-in user and converted into the
    ''' Shared view-model lists. The three special-access fields are replaced with new lists on
    ''' every call.
    ''' </summary>
    Private Sub GetAllWorkLocationsForUser()
        Dim clinicsForUser As New List(Of Model.Clinic)
        Dim LocalAgenciesForUser As New List(Of Model.LocalAgency)
        Dim StateAgenciesForUser As New List(Of Model.StateAgency)
        m_SpecialAccessStateAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessLocalAgencyIDsForUser = New List(Of Integer)
        m_SpecialAccessClinicIDsForUser = New List(Of Integer)

        AppUser.GetWorkLocationListsForUser(AppUser.LoggedInUser.ID, clinicsForUser, LocalAgenciesForUser, StateAgenciesForUser, True, m_SpecialAccessClinicIDsForUser, m_SpecialAccessLocalAgencyIDsForUser, m_SpecialAccessStateAgencyIDsForUser)
        AppUser.LoggedInUser.AssignClinicsList(clinicsForUser)
        AppUser.LoggedInUser.AssignLocaAgencyList(LocalAgenciesForUser)
        AppUser.LoggedInUser.AssignStateAgencyList(StateAgenciesForUser)
        AppUser.LoggedInUser.AssignSpecialAccessStateAgencyIDsList(m_SpecialAccessStateAgencyIDsForUser)
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(StateAgenciesForUser)

        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(LocalAgenciesForUser)
        m_AllClinicsForUser = ConvertToClinicVM(clinicsForUser)
        ' Appends one unchecked checkbox per clinic to this instance's AllClinicCheckBox.
        ConvertToClinicLocation(m_AllClinicsForUser)

    End Sub
    Private Sub CheckForSingleLocation()

    End Sub
    ''' <summary>
    ''' Wraps each state agency model in a view model and keeps the input order. The two functions
    ''' below do the same for local agencies and clinics.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(ByVal StateAgencies As IList(Of Model.StateAgency)) As List(Of StateAgencyVM)
        Dim StateAgenciesVM As New List(Of StateAgencyVM)
        For Each SA In StateAgencies
            Dim saVM As New StateAgencyVM With {.StateAgency = SA}
            StateAgenciesVM.Add(saVM)
        Next
        Return StateAgenciesVM
    End Function
    Private Function ConvertToLocalAgencyVM(ByVal LocalAgencies As IList(Of Model.LocalAgency)) As List(Of LocalAgencyVM)
        Dim LocalAgenciesVM As New List(Of LocalAgencyVM)
        For Each LA In LocalAgencies
            Dim laVM As New LocalAgencyVM()
            laVM.LocalAgency = LA
            LocalAgenciesVM.Add(laVM)
        Next
        Return LocalAgenciesVM
    End Function

    Private Function ConvertToClinicVM(ByVal Clinics As List(Of Model.Clinic)) As List(Of ClinicVM)
        Dim ClinicsVM As New List(Of ClinicVM)
        For Each CI In Clinics
            Dim clinicVMItem As New ClinicVM()
            clinicVMItem.Clinic = CI
            ClinicsVM.Add(clinicVMItem)
        Next
        Return ClinicsVM
    End Function
    Private Sub ConvertToClinicLocation(ByVal ClinicsVMs As IList(Of ClinicVM))

        For Each clinicVMItem In ClinicsVMs
            Me.AllClinicCheckBox.Add(New ClinicCheckboxList(False, clinicVMItem))
        Next


    End Sub
    ''' <summary>
    ''' Every local agency starts unchecked and collapsed. SetValues later checks and expands the
    ''' ones the organization is linked to.
    ''' </summary>
    Private Function ConvertToLocalAgencyLocation(ByVal LocalAgencies As IList(Of LocalAgencyVM)) As List(Of LocalAgencyCheckboxList)
        Dim LocalAgencyList As New List(Of LocalAgencyCheckboxList)
        For Each localAgencyVMItem In LocalAgencies
            LocalAgencyList.Add(New LocalAgencyCheckboxList(False, localAgencyVMItem))
        Next

        Return LocalAgencyList
    End Function

    ''' <summary>
    ''' The defaults are tried from the highest level down: state agency, then local agency, then
    ''' clinic. The first default the user has special access to sets the context and returns.
    ''' Example: a default state agency without special access and a default local agency with it
    ''' gives LocalAgencyLevelContext. If none matches, the field is left unchanged.
    ''' </summary>
    Private Sub SetInitialDefaultLocationContext()

        If Not AppUser.LoggedInUser.DefaultStateAgency Is Nothing Then
            If Me.m_SpecialAccessStateAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultStateAgency.ID) Then
                m_DefaultLocationContext = LocationContext.StateLevelContext
                Return
            End If
        End If

        If Not AppUser.LoggedInUser.DefaultLocalAgency Is Nothing Then
            If Me.m_SpecialAccessLocalAgencyIDsForUser.Contains(AppUser.LoggedInUser.DefaultLocalAgency.ID) Then
                m_DefaultLocationContext = LocationContext.LocalAgencyLevelContext
                Return
            End If
        End If

        If Not AppUser.LoggedInUser.DefaultClinic Is Nothing Then
            If Me.m_SpecialAccessClinicIDsForUser.Contains(AppUser.LoggedInUser.DefaultClinic.ID) Then
                m_DefaultLocationContext = LocationContext.ClinicLevelContext
                Return
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the error summary only while any errors remain, including those from the address
    ''' controls through the ValidationErrors override.
    ''' </summary>
    Private Sub CheckValidationSummaryVisibility()
        If Me.ValidationErrors.Count > 0 Then
            Me.IsValidationErrorSummaryVisible = True
        Else
            Me.IsValidationErrorSummaryVisible = False
        End If

    End Sub
    ''' <summary>
    ''' Auto-selects an access level only when the user's special access is a single location, or
    ''' lies entirely at one level. Example: 0 clinics, 3 local agencies and 0 state agencies gives
    ''' a count of 3, which equals the local count, so it proceeds. 2 clinics and 1 state agency
    ''' gives 3, which matches no single list, so nothing is chosen. A count of 0 never proceeds.
    ''' </summary>
    Private Sub SetLocationAccessLevel()

        Dim count = m_SpecialAccessClinicIDsForUser.Count + m_SpecialAccessLocalAgencyIDsForUser.Count + m_SpecialAccessStateAgencyIDsForUser.Count
        If count = 1 OrElse
           ((count > 1) AndAlso
             ((count = m_SpecialAccessClinicIDsForUser.Count OrElse count = m_SpecialAccessLocalAgencyIDsForUser.Count) OrElse
               (count = m_SpecialAccessStateAgencyIDsForUser.Count))) Then
            ' if nothing is selected
            If Me.IsLocalAgencyLevelAccessSelected = False AndAlso
               Me.IsStateAgencyLevelAccessSelected = False AndAlso
               Me.IsClinicLevelAccessSelected = False Then
                ' When no level is selected yet, the highest level the user has access to is
                ' chosen.
                If Me.HasStateAgencyLevelAccess Then
                    Me.IsStateAgencyLevelAccessSelected = True
                ElseIf Me.HasLocalAgencyLevelAccess Then
                    Me.IsLocalAgencyLevelAccessSelected = True
                ElseIf Me.HasClinicLevelAccess Then
                    Me.IsClinicLevelAccessSelected = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks a single field. Its old errors are cleared first, and PropertyChanged is always
    ''' raised for the field afterwards so that bound error displays refresh. Optional fields
    ''' (phone, email, website, fax) are checked only when they have a value. Name and type are
    ''' always required.
    ''' </summary>
    Private Sub Validate(ByVal param As String)
        Me.ClearValidationErrors(param)
        If param = "Name" Then
            If (IsNothing(Name)) Or Len(Name) = 0 Then
                AddValidationError("Name", StringTable.OutreachOrganization.ValidationErrorMessages.Name, MessageType.Erratum)
            End If
        ElseIf param = "SelectedOutreachType" Then
            If SelectedOutreachType Is Nothing OrElse SelectedOutreachType.ID = 0 Then
                AddValidationError("SelectedOutreachType", StringTable.OutreachOrganization.ValidationErrorMessages.OutreachType, MessageType.Erratum)
            End If
        ElseIf String.Equals(param, "TelephoneNumber") Then
            If Not String.IsNullOrEmpty(TelephoneNumber) Then
                If Not Framework.Formatting.US.ValidatePhoneNumberFormat(TelephoneNumber) Then
                    AddValidationError(param, StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
                Else
                    If Not Framework.Formatting.US.ValidateAreaCodeFormat(TelephoneNumber) Then
                        AddValidationError(param, StringTable.ValidationErrorMessages.PhoneNumber.InvalidAreaCode, MessageType.Erratum)
                    End If

                End If
            End If
        ElseIf String.Equals(param, "EmailAddress") Then
            If Not String.IsNullOrEmpty(m_EmailAddress) Then
                Me.m_EmailAddress = m_EmailAddress.Trim
                If Not Framework.Formatting.US.ValidateEmail(m_EmailAddress) Then
                    AddValidationError(param, StringTable.ValidationErrorMessages.Email.InvalidFormat, MessageType.Erratum)
                End If
            End If
        ElseIf String.Equals(param, "WebsiteURL") Then
            If Not String.IsNullOrEmpty(m_WebsiteURL) Then
                If Not Uri.IsWellFormedUriString(m_WebsiteURL, UriKind.Absolute) Then
                    AddValidationError(param, StringTable.Dashboard.ValidationErrorMessages.ExternalNavigationLinkRequired, MessageType.Erratum)
                End If
            End If
        ElseIf String.Equals(param, "FaxNumber") Then
            ' Only the length of the fax number is checked. A value of 1 to 9 characters fails, so
            ' "555-1234" (8 characters) is rejected, while any 10 or more characters pass without
            ' a format check.
            If Len(FaxNumber) > 0 And Len(FaxNumber) < 10 Then
                AddValidationError(param, StringTable.ValidationErrorMessages.PhoneNumber.InvalidFaxFormat, MessageType.Erratum)
            End If
        End If

        RaisePropertyChanged(param)
    End Sub

    ''' <summary>
    ''' Clears every error, then re-runs each field check, the physical address control's checks and
    ''' the hours checks. The result depends only on whether ValidationErrors is empty afterwards,
    ''' and that collection includes both address controls' errors. hasHoursError is set but does
    ''' not decide the result.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim HasNoValidationErrors As Boolean = True
        ClearAllValidationErrors()
        Me.IsValidationErrorSummaryVisible = False

        'Validate Physical Address   
        PhysicalAddress.ValidateAll()

        'Validate Name
        If Not Me.HasBeenValidated("Name") Then
            Validate("Name")
        End If

        'Validate Outreach Type
        If Not Me.HasBeenValidated("SelectedOutreachType") Then
            Validate("SelectedOutreachType")
        End If

        'Validate Website URL
        If Not Me.HasBeenValidated("WebsiteURL") Then
            Validate("WebsiteURL")
        End If

        'Validate Telephone Number
        If Not Me.HasBeenValidated("TelephoneNumber") Then
            Validate("TelephoneNumber")
        End If
        'Validate Email address
        If Not Me.HasBeenValidated("EmailAddress") Then
            Validate("EmailAddress")
        End If
        'Validate  FaxtNumber
        If Not Me.HasBeenValidated("FaxNumber") Then
            Validate("FaxNumber")
        End If

        'Validate Hours Of operation
        Dim hasHoursError As Boolean = False

        ' Hours are checked with IsRequired False, so a day with no times passes. The only error
        ' possible here is an end time earlier than the start time.
        With SundayHoursOfOperation
            If IsHoursInvalid(SundayHoursOfOperation, Me, False) Then
                hasHoursError = True

            End If

        End With

        With MondayHoursOfOperation
            If IsHoursInvalid(MondayHoursOfOperation, Me, False) Then
                hasHoursError = True

            End If

        End With

        With TuesdayHoursOfOperation
            If IsHoursInvalid(TuesdayHoursOfOperation, Me, False) Then
                hasHoursError = True

            End If

        End With
        With WednesdayHoursOfOperation
            If IsHoursInvalid(WednesdayHoursOfOperation, Me, False) Then
                hasHoursError = True

            End If
        End With

        With ThursdayHoursOfOperation
            If IsHoursInvalid(ThursdayHoursOfOperation, Me, False) Then
                hasHoursError = True

            End If
        End With
        With FridayHoursOfOperation
            If IsHoursInvalid(FridayHoursOfOperation, Me, False) Then
                hasHoursError = True

            End If
        End With

        With SaturdayHoursOfOperation
            If IsHoursInvalid(SaturdayHoursOfOperation, Me, False) Then
                hasHoursError = True

            End If
        End With


        If Me.ValidationErrors.Count = 0 Then
            Return True
        Else
            RaisePropertyChanged("IsActuallyRequired")
            Me.IsValidationErrorSummaryVisible = True
            Return False
        End If

    End Function

    ''' <summary>
    ''' Combines this view model's errors with those of both address controls. The mailing control's
    ''' errors therefore count even when IsMailingAddressDifferent is False.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim result As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            If PhysicalAddress IsNot Nothing Then
                result = result.Concat(PhysicalAddress.ValidationErrors)
            End If

            If MailingAddress IsNot Nothing Then
                result = result.Concat(MailingAddress.ValidationErrors)
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Acts only when the default context is state level. The flag is cleared when the selected
    ''' state agency is the user's default and state level is selected. Otherwise it is set. In
    ''' other contexts the flag is left unchanged.
    ''' </summary>
    Public Sub CheckDefaultState()
        If m_DefaultLocationContext = LocationContext.StateLevelContext Then
            If (Me.SelectedStateAgency.ID = AppUser.LoggedInUser.DefaultStateAgency.ID) AndAlso (Me.IsStateAgencyLevelAccessSelected) Then
                IsDefaultLocationNotSetOrChanged = False
            Else
                IsDefaultLocationNotSetOrChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A Shared method so that any view model can use it. It clears the day's own errors and then
    ''' adds errors to both the day and the given view model. The view model's errors go under a
    ''' name built from the day, such as "FridayHoursOfOperation". It returns True if any rule
    ''' failed.
    ''' </summary>
    Public Shared Function IsHoursInvalid(ByVal hours As VendorHoursOfOperation, ByVal vm As ViewModelBase, Optional ByVal IsRequired As Boolean = False) As Boolean
        Dim result As Boolean
        Dim day As VendorHoursOfOperation.DayOfWeek = hours.Day
        hours.ClearAllValidationErrors()
        Dim errorFieldName As String = String.Format("{0}HoursOfOperation", day.ToString())

        With hours
            ' Required times are enforced only for a day that is open, not 24 hours, and only when
            ' the caller asks for required hours. Start and end are checked separately, so both
            ' can be reported.
            If Not .Closed And Not .TwentyFourHours And IsRequired Then
                If Not .StartTime.HasValue Then
                    result = True
                    vm.AddValidationError(errorFieldName, String.Format(StringTable.Vendor.ValidationErrorMessages.HoursRequiredForDay, "Start", day.ToString), MessageType.Erratum)
                    hours.AddValidationError("StartTime", String.Format(StringTable.Vendor.ValidationErrorMessages.HoursRequiredForDay, "Start", day.ToString), MessageType.Erratum)
                End If
                If Not .EndTime.HasValue Then
                    result = True
                    vm.AddValidationError(errorFieldName, String.Format(StringTable.Vendor.ValidationErrorMessages.HoursRequiredForDay, "End", day.ToString), MessageType.Erratum)
                    hours.AddValidationError("EndTime", String.Format(StringTable.Vendor.ValidationErrorMessages.HoursRequiredForDay, "End", day.ToString), MessageType.Erratum)
                End If
            End If

            ' Both values must be present before the times are compared. Example: a start of 17:00
            ' and an end of 09:00 adds the end-time error to the day's "EndTime" and to the view
            ' model's day field. Equal times pass.
            If .EndTime.HasValue And .StartTime.HasValue AndAlso .EndTime < .StartTime Then
                result = True
                vm.AddValidationError(errorFieldName, String.Format(StringTable.Vendor.ValidationErrorMessages.HoursOfOperationEndTime, day.ToString), MessageType.Erratum)
                hours.AddValidationError("EndTime", String.Format(StringTable.Vendor.ValidationErrorMessages.HoursOfOperationEndTime, day.ToString), MessageType.Erratum)
            End If

        End With

        ' we have to select the section on the screen for them to be alerted.
        vm.RaisePropertyChanged(errorFieldName)
        ' The view model's day field is raised in every case so the view can refresh that section,
        ' whether or not an error was added.
        Return result
    End Function


    ''' <summary>
    ''' Only start and end time edits trigger the check. Other day properties, such as Closed,
    ''' change without revalidation here.
    ''' </summary>
    Private Sub HoursOfOperationPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "StartTime" OrElse e.PropertyName = "EndTime" Then
            Dim hours As VendorHoursOfOperation = CType(sender, VendorHoursOfOperation)
            IsHoursInvalid(hours, Me, False)
            PageIsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps each local agency's HasSelectedClinics in step with its visible clinics. Checking any
    ''' clinic sets the flag. Unchecking clears it only when no other visible clinic of that agency
    ''' is still checked.
    ''' </summary>
    Private Sub ClinicSelectionChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName.Equals("Checked") Then
            ' Find the LSA object and set HasSelecteClinics so validation is correct
            Dim clinicCheckboxListVM As ClinicCheckboxList = CType(sender, ClinicCheckboxList)
            If clinicCheckboxListVM.Checked Then
                Dim local As LocalAgencyCheckboxList = LocalAgencies.FirstOrDefault(Function(o) o.LocalAgency.ID = clinicCheckboxListVM.LocalAgency.ID)
                local.HasSelectedClinics = True
            Else
                Dim local As LocalAgencyCheckboxList = LocalAgencies.FirstOrDefault(Function(o) o.LocalAgency.ID = clinicCheckboxListVM.LocalAgency.ID)
                Dim agencyClinics = Clinics.Where(Function(o) o.LocalAgency.ID = clinicCheckboxListVM.LocalAgency.ID)
                If Not agencyClinics.Any(Function(o) o.Checked) Then
                    local.HasSelectedClinics = False
                End If
            End If

            PageIsDirty = True
            RaisePropertyChanged("LocalAgencies")
        End If
    End Sub

    ''' <summary>
    ''' Only IsExpanded changes are acted on, so checking or renaming an agency does not change the
    ''' clinic list.
    ''' </summary>
    Private Sub LocalAgencyExpandListPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

        'this avoids listening to the item property which on this screen is id, name, checked, isexpanded 
        If e.PropertyName.Equals("IsExpanded") Then
            OnUpdateClinic(sender)
        End If
    End Sub
    ''' <summary>
    ''' Expanding an agency subscribes its clinic checkboxes from AllClinicCheckBox and adds them to
    ''' Clinics. Collapsing unsubscribes and removes them. Clinics that were checked have Checked
    ''' set to True again, so their state survives in AllClinicCheckBox, which CopyValues reads.
    ''' </summary>
    Private Sub OnUpdateClinic(Obj As Object)
        Dim _vm As LocalAgencyCheckboxList = CType(Obj, LocalAgencyCheckboxList)
        If Not IsNothing(_vm) Then

            If _vm.IsExpanded Then
                Dim clinicsOfAgency = AllClinicCheckBox.Where(Function(o) o.LocalAgency.ID = _vm.ID)
                For Each clinicItem In clinicsOfAgency
                    Dim _clinic As ClinicCheckboxList = clinicItem
                    AddHandler _clinic.PropertyChanged, AddressOf ClinicSelectionChanged
                    Clinics.Add(_clinic)

                Next
            Else
                ' This query is deferred and runs again on each Contains call. Each clinic is
                ' tested before it is removed, so a checked clinic is still found while it is in
                ' Clinics.
                Dim cliniocListByLA = Clinics.Where(Function(o) o.LocalAgency.ID = _vm.ID AndAlso o.Checked)
                For Each removeClinic In AllClinicCheckBox.Where(Function(o) o.LocalAgency.ID = _vm.ID)
                    Dim removedFromView As ClinicCheckboxList = removeClinic
                    If cliniocListByLA.Contains(removeClinic) Then

                        removedFromView.Checked = True
                    End If
                    RemoveHandler removedFromView.PropertyChanged, AddressOf ClinicSelectionChanged
                    Clinics.Remove(removedFromView)
                Next

            End If
        End If
    End Sub
End Class
