' Backs a screen that looks up one vendor, by WIC ID or SNAP ID, or one corporate vendor parent,
' shows its contact details and lists its portal users. A search runs off the UI thread and fills
' the detail properties, chooses the private m_Vendor or m_VendorParent, then rebuilds the user
' grid through GetVendorPortalUsersGridData. The enable/disable, archive, reset-password and
' add-user actions all work on SelectedVendorPortalUser or on whichever entity the last search
' loaded, then refresh the grid. The heading and title properties read m_Vendor and m_VendorParent
' directly, so every path that changes those fields must raise their change notifications itself.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Framework.Logging
Imports Tormevo.Framework.Entities
Imports Tormevo.Framework.Services
Imports Tormevo.Framework.Utility
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Framework.ViewModel.Interfaces
Imports Tormevo.Framework.ViewModel.Security
Imports Tormevo.Model

''' <summary>
''' Vendor Portal Vendor Search View Model
''' </summary>
Public Class VendorPortalVendorSearch : Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region " Constructor "
    ''' <summary>
    ''' Initializes a new instance of the VendorPortalVendorSearch class
    ''' </summary>
    Public Sub New()
        ' Sets the help topic for this page and loads the vendor parent drop-down once, sorted by
        ' name.
        Me.HelpLink = Help.Manage_Vendor_Portal_Users

        ' ToList materializes the parents so the list can later be cleared and replaced by
        ' OnReset.
        VendorParents = Model.VendorParent.GetvendorParentAll.OrderBy(Function(x) x.Name).ToList
    End Sub
#End Region

#Region " Properties "
    Private m_WicID As String
    Public Property WicID() As String
        Get
            Return m_WicID
        End Get
        Set(value As String)
            m_WicID = value
            RaisePropertyChanged("WicID")
        End Set
    End Property

    Private m_SNAPID As String
    Public Property SNAPID() As String
        Get
            Return m_SNAPID
        End Get
        Set(value As String)
            m_SNAPID = value
            RaisePropertyChanged("SNAPID")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change notification, and the searches write the backing field m_Vendor
    ''' directly rather than going through this property.
    ''' </summary>
    Private m_Vendor As Model.Vendor
    Public Property Vendor() As Model.Vendor
        Get
            Return m_Vendor
        End Get
        Set(value As Model.Vendor)
            m_Vendor = value
        End Set
    End Property
    ''' <summary>
    ''' Has no public property; it is set only by OnThreadedSearch and cleared by OnReset, and a
    ''' non-Nothing value here switches the titles to their corporate wording.
    ''' </summary>
    Private m_VendorParent As Model.VendorParent

    Private m_VendorName As String
    Public Property VendorName() As String
        Get
            Return m_VendorName
        End Get
        Set(value As String)
            m_VendorName = value
            RaisePropertyChanged("VendorName")
        End Set
    End Property

    Private m_ContactName As String
    Public Property ContactName() As String
        Get
            Return m_ContactName
        End Get
        Set(value As String)
            m_ContactName = value
            RaisePropertyChanged("ContactName")
        End Set
    End Property

    Private m_Phone As String
    Public Property Phone() As String
        Get
            Return m_Phone
        End Get
        Set(value As String)
            m_Phone = value
            ' FormattedPhone is derived from Phone, so both names are raised so the view refreshes
            ' the formatted text too.
            RaisePropertyChanged("Phone", "FormattedPhone")
        End Set
    End Property

    Private m_Address As String
    Public Property Address() As String
        Get
            Return m_Address
        End Get
        Set(value As String)
            m_Address = value
            RaisePropertyChanged("Address")
        End Set
    End Property

    Private m_CSZ As String
    Public Property CSZ() As String
        Get
            Return m_CSZ
        End Get
        Set(value As String)
            m_CSZ = value
            RaisePropertyChanged("CSZ")
        End Set
    End Property

    Private m_IsEnabled As Boolean
    Public Property IsEnabled() As Boolean
        Get
            Return m_IsEnabled
        End Get
        Set(value As Boolean)
            m_IsEnabled = value
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property

    Private m_IsAddUserEnabled As Boolean
    Public Property IsAddUserEnabled() As Boolean
        Get
            Return m_IsAddUserEnabled
        End Get
        Set(value As Boolean)
            m_IsAddUserEnabled = value
            RaisePropertyChanged("IsAddUserEnabled")
        End Set
    End Property

    Private m_IsNotVendorParentSearch As Boolean = True   ' Assume we are not searching by default
    Public Property IsNotVendorParentSearch() As Boolean  ' Needed so if A single Vendor Parent is selected, the individual search items are disabled
        Get
            Return m_IsNotVendorParentSearch
        End Get
        Set(value As Boolean)
            m_IsNotVendorParentSearch = value
            RaisePropertyChanged("IsNotVendorParentSearch")
        End Set
    End Property

    Private m_IsNotifyUserEnabled As Boolean = False
    Public Property IsNotifyUserEnabled() As Boolean
        Get
            Return m_IsNotifyUserEnabled
        End Get

        Set(value As Boolean)
            m_IsNotifyUserEnabled = value
            RaisePropertyChanged("IsNotifyUserEnabled")
        End Set
    End Property

    Private m_VendorParents As IList(Of Model.VendorParent)
    Public Property VendorParents() As IList(Of Model.VendorParent)
        Get
            Return m_VendorParents
        End Get
        Set(value As IList(Of Model.VendorParent))
            m_VendorParents = value
            RaisePropertyChanged("VendorParents")
        End Set
    End Property

    Private m_SelectedVendorParent As Model.VendorParent
    Public Property SelectedVendorParent() As Model.VendorParent
        Get
            Return m_SelectedVendorParent
        End Get
        Set(value As Model.VendorParent)
            m_SelectedVendorParent = value
            RaisePropertyChanged("SelectedVendorParent")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty collection so the grid binding has something before the first search;
    ''' GetVendorPortalUsersGridData later replaces the whole instance.
    ''' </summary>
    Private m_VendorPortalUsersGrid As New ThreadSafeObservableCollection(Of VendorPortalUsersGrid)
    Public Property VendorPortalUsersGrid() As ThreadSafeObservableCollection(Of VendorPortalUsersGrid)
        Get
            Return m_VendorPortalUsersGrid
        End Get
        Set(value As ThreadSafeObservableCollection(Of VendorPortalUsersGrid))
            m_VendorPortalUsersGrid = value
            RaisePropertyChanged("VendorPortalUsersGrid")
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new empty row rather than Nothing, so the row handlers read its fields instead
    ''' of a null reference before the user picks a row.
    ''' </summary>
    Private m_SelectedVendorPortalUser As New VendorPortalUsersGrid
    Public Property SelectedVendorPortalUser() As VendorPortalUsersGrid
        Get
            Return m_SelectedVendorPortalUser
        End Get
        Set(value As VendorPortalUsersGrid)
            m_SelectedVendorPortalUser = value
            RaisePropertyChanged("SelectedVendorPortalUser")
        End Set
    End Property

    Private m_VendorPortalUserPasswordResetPopup As VendorPortalUserPasswordResetPopup
    Public Property VendorPortalUserPasswordResetPopup() As VendorPortalUserPasswordResetPopup
        Get
            Return m_VendorPortalUserPasswordResetPopup
        End Get

        Set(value As VendorPortalUserPasswordResetPopup)
            m_VendorPortalUserPasswordResetPopup = value
            RaisePropertyChanged("VendorPortalUserPasswordResetPopup")
        End Set
    End Property
    ''' <summary>
    ''' VendorPortalAddUser Popup
    ''' </summary>
    Private m_VendorPortalAddUserPopup As VendorPortalAddUserPopup
    Public Property VendorPortalAddUserPopup() As VendorPortalAddUserPopup
        Get
            Return m_VendorPortalAddUserPopup
        End Get

        Set(value As VendorPortalAddUserPopup)
            m_VendorPortalAddUserPopup = value
            RaisePropertyChanged("VendorPortalAddUserPopup")
        End Set
    End Property

    Public ReadOnly Property ArchiveButtonVisible() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanManageVendorPortalUsers() As Boolean
        Get
            ' Re-evaluated on every read; the grid builder calls it once per flag per user, and
            ' AddUserPopupCommand uses it as its can-execute test.
            Return SecurityManager.HasUpdateAccess(AccessDesignationEnum.ManageVendorPortalUsers, True)
        End Get
    End Property

    Public ReadOnly Property FormattedPhone As String
        Get
            ' Recomputed on each read from Phone, which is why the Phone setter also notifies this
            ' name.
            Return Formatting.US.FormatPhoneNumber(Phone)
        End Get
    End Property

    Public ReadOnly Property InformationHeading As String
        Get
            ' A loaded vendor parent takes precedence over a vendor; after a search only one of
            ' the two fields is set, because OnThreadedSearch clears the other.
            If Not m_VendorParent Is Nothing Then
                Return "Corporate Information"
            ElseIf Not m_Vendor Is Nothing Then
                Return "Vendor Information"
            Else
                Return "Information"
            End If
        End Get
    End Property

    Public ReadOnly Property AddUserPopupTitle As String
        Get
            If Not m_VendorParent Is Nothing Then
                Return "Add Corporate Portal User"
            Else
                Return "Add Vendor Portal User"
            End If
        End Get
    End Property

    Public ReadOnly Property ResetUserPasswordTitle As String
        Get
            If Not m_VendorParent Is Nothing Then
                Return "Corporate Portal User Password Reset"
            Else
                Return "Vendor Portal User Password Reset"
            End If
        End Get
    End Property

    Public ReadOnly Property GridTitle As String
        Get
            If Not m_VendorParent Is Nothing Then
                Return "Corporate Portal Users"
            ElseIf Not m_Vendor Is Nothing Then
                Return "Vendor Portal Users"
            Else
                Return "Portal Users"
            End If
        End Get
    End Property

    Public ReadOnly Property VendorParentChange As ICommand
        Get
            ' The handler receives EventParameters from the view; this command is gated on plain
            ' access to the vendor portal user designation, not on update access.
            Return New RelayCommand(AddressOf OnVendorParentChange, Function(x) SecurityManager.HasAccess(AccessDesignationEnum.ManageVendorPortalUsers, True))
        End Get
    End Property

    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' Each read builds a new RelayCommand, so the can-execute tests are bound at the
            ' moment the view fetches the command.
            Return New RelayCommand(AddressOf OnSearch, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property ResetCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnReset, Function(x) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property ArchiveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnArchive)
        End Get
    End Property

    Public ReadOnly Property EnableDisableCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEnableDisable)
        End Get
    End Property

    Public ReadOnly Property ResetPasswordPopupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnResetPasswordPopup, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property AddUserPopupCommand As ICommand
        Get
            ' Enabled by update permission alone; IsAddUserEnabled is a separate flag that the
            ' search sets.
            Return New RelayCommand(AddressOf OnAddUserPopup, Function() CanManageVendorPortalUsers)
        End Get
    End Property

#End Region

#Region " Commands "
    ''' <summary>
    ''' Vendor Parent Change handler - Disable individual searching when a specific Vendor Parent is selected
    ''' </summary>
    Private Sub OnVendorParentChange(value As Object)
        ' The CommandParameter carries the selected parent; a non-Nothing value means a parent was
        ' chosen, which clears both ID boxes and disables them through IsNotVendorParentSearch.
        Dim param = CType(value, EventParameters)
        If Not IsNothing(param.CommandParameter) Then
            WicID = String.Empty
            SNAPID = String.Empty
            IsNotVendorParentSearch = False

        Else
            ' Clearing the selection only re-enables the ID boxes; it does not restore any IDs
            ' cleared earlier.
            IsNotVendorParentSearch = True
        End If
    End Sub
    ''' <summary>
    ''' Reset command click handler
    ''' </summary>
    Private Sub OnReset(ByVal NavigateTo As Object)
        ' The private entity fields are cleared directly, so the derived titles are only refreshed
        ' by the explicit notification at the end of this method.
        m_Vendor = Nothing
        m_VendorParent = Nothing
        SelectedVendorParent = Nothing
        ' The old list instance is emptied before a fresh list from GetvendorParentAll replaces
        ' it; this reload does not apply the name ordering used in the constructor.
        VendorParents.Clear()
        VendorParents = Model.VendorParent.GetvendorParentAll.ToList
        IsNotVendorParentSearch = True
        SNAPID = String.Empty
        WicID = String.Empty
        VendorName = String.Empty
        ContactName = String.Empty
        Phone = String.Empty
        Address = String.Empty
        CSZ = String.Empty
        IsEnabled = False
        IsAddUserEnabled = False
        ' Empties the current grid collection in place rather than replacing it, so the bound view
        ' sees the rows disappear.
        VendorPortalUsersGrid.Clear()
        RaisePropertyChanged("InformationHeading", "AddUserPopupTitle", "ResetUserPasswordTitle", "GridTitle")
    End Sub
    ''' <summary>
    ''' Search buttoon click handler
    ''' </summary>
    Private Sub OnSearch(ByVal NavigateTo As Object)
        ' Shows the busy indicator before the work is queued; OnThreadedSearch is responsible for
        ' clearing it on every path.
        IsPageLoading = True

        ' Passes OnThreadedSearch and its argument as a tuple to the base class, which runs it
        ' asynchronously so the UI stays responsive while the data loads.
        StartAsynchronousTasks(New System.Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, NavigateTo))
    End Sub
    ''' <summary>
    ''' Threaded Search routine to keep UI responsive
    ''' </summary>
    Private Sub OnThreadedSearch(ByVal Obj As Object)
        ' At least one criterion is required; this check sits outside the Try, so the loading flag
        ' has to be cleared by hand before returning.
        If String.IsNullOrEmpty(WicID) AndAlso String.IsNullOrEmpty(SNAPID) AndAlso Me.SelectedVendorParent Is Nothing Then
            PostStatusMessage(StringTable.VendorPortalAppUser.ValidationErrorMessages.NoCriteria)
            IsPageLoading = False
            Return
        End If
        Try
        ' Criteria are applied in priority order: parent, then WIC ID, then SNAP ID, and the
        ' lower-priority boxes are blanked. For example, WicID "V12" with SNAPID "34" searches by
        ' WIC and clears SNAPID.
        If Not SelectedVendorParent Is Nothing Then
            SNAPID = String.Empty
            WicID = String.Empty
            ' Reloads the parent by ID instead of using the drop-down item, so the contacts, phone
            ' and address come from a fresh fetch.
            m_VendorParent = Model.VendorParent.GetVendorParent(Me.SelectedVendorParent.ID)
            m_Vendor = Nothing
        ElseIf Not String.IsNullOrEmpty(WicID) Then
            SNAPID = String.Empty
            ' Every uppercase "V" is removed before the lookup, so "V1234" is searched as "1234";
            ' a lowercase "v" is left in place.
            m_Vendor = Model.Vendor.GetVendorByWicID(WicID.Replace("V", ""))
            m_VendorParent = Nothing
        ElseIf Not String.IsNullOrEmpty(SNAPID) Then
            WicID = String.Empty
            m_Vendor = Model.Vendor.GetVendorBySNAPID(SNAPID)
            m_VendorParent = Nothing
        Else
            m_Vendor = Nothing
            m_VendorParent = Nothing
        End If

        ' The vendor branch needs a vendor and no parent; a vendor with an ID of 0 or less fills
        ' nothing and posts no message.
        If Not m_Vendor Is Nothing And m_VendorParent Is Nothing Then
            If m_Vendor.ID > 0 Then
                VendorName = m_Vendor.Name
                ' SingleOrDefault yields Nothing when there is no primary contact and throws when
                ' there is more than one; an exception leaves the Try, and Finally still clears
                ' the loading flag.
                ContactName = (From vendorContact In m_Vendor.VendorContactPersons.Where(Function(vendorContact) vendorContact.IsPrimary.GetValueOrDefault) Select vendorContact.Person.FullName).SingleOrDefault
                Phone = If(m_Vendor.Phone IsNot Nothing, m_Vendor.Phone.Number, String.Empty)
                Address = m_Vendor.CurrentPhysicalAddress.StreetAddress1
                ' Builds the city-state-zip line, for example City "Springfield", State "IL",
                ' ZipCode "62701" gives "Springfield, IL 62701".
                CSZ = m_Vendor.CurrentPhysicalAddress.City + ", " + m_Vendor.CurrentPhysicalAddress.State.Abbreviation + " " + m_Vendor.CurrentPhysicalAddress.ZipCode
                IsEnabled = True

                ' getting Vendor Portal Users for the selected vendor
                GetVendorPortalUsersGridData(m_Vendor.ID, Nothing)

                ' The Add User button becomes enabled upon a valid search
                IsAddUserEnabled = True
            End If
        ElseIf Not m_VendorParent Is Nothing AndAlso m_VendorParent.ID > 0 Then
            VendorName = m_VendorParent.Name
            ' Primary contacts are also filtered to this parent's ID, and SingleOrDefault applies
            ' the same none/one/many rule as the vendor branch.
            ContactName = (From vendorParentContact In m_VendorParent.VendorContactPersons.Where(Function(vendorParentContact) vendorParentContact.IsPrimary.GetValueOrDefault AndAlso vendorParentContact.VendorParentID = m_VendorParent.ID) Select vendorParentContact.Person.FullName).SingleOrDefault
            Phone = If(m_VendorParent.OfficePhone IsNot Nothing, m_VendorParent.OfficePhone.Number, String.Empty)
            Address = m_VendorParent.PhysicalAddress.StreetAddress1
            CSZ = m_VendorParent.PhysicalAddress.City + ", " + m_VendorParent.PhysicalAddress.State.Abbreviation + " " + m_VendorParent.PhysicalAddress.ZipCode
            IsEnabled = True

            ' getting Vendor Portal Users for the selected corporation
            GetVendorPortalUsersGridData(Nothing, m_VendorParent.ID)

            ' The Add User button becomes enabled upon a valid search
            IsAddUserEnabled = True
        Else
            ' Reached when the lookup returned nothing or an ID of 0 or less; the buttons are
            ' disabled, but the detail fields and grid from the previous search are left as they
            ' were.
            PostStatusMessage(StringTable.VendorPortalAppUser.InformationalMessages.NoMatchFound)
            IsEnabled = False
            IsAddUserEnabled = False
        End If

        ' The heading and title getters depend on fields that raise no notifications, so they are
        ' refreshed here after the fields change.
        RaisePropertyChanged("InformationHeading", "AddUserPopupTitle", "ResetUserPasswordTitle", "GridTitle")

        Finally
            ' Runs on success and on exception, so the busy indicator cannot stay on after a
            ' failed lookup.
            IsPageLoading = False
        End Try
    End Sub

    Private Sub OnEnableDisable(ByVal NavigateTo As Object)
        ' Toggles on the row's Status text: "Enabled" turns the user off, and anything else turns
        ' the user on.
        Dim vendorPortalAppUserID = SelectedVendorPortalUser.AppUserID

        If (SelectedVendorPortalUser.Status.Equals("Enabled")) Then
            VendorPortalAppUser.SetVendorPortalUserActiveFlag(False, vendorPortalAppUserID)
            ' Only the Status, button text and CanResetPassword of this row are updated in memory;
            ' the grid is not reloaded, so the row's other flags keep their earlier values.
            SelectedVendorPortalUser.Status = "Disabled"
            SelectedVendorPortalUser.EnabledButtonText = "Enable"
            SelectedVendorPortalUser.CanResetPassword = False
        Else
            VendorPortalAppUser.SetVendorPortalUserActiveFlag(True, vendorPortalAppUserID)
            SelectedVendorPortalUser.Status = "Enabled"
            SelectedVendorPortalUser.EnabledButtonText = "Disable"
            SelectedVendorPortalUser.CanResetPassword = True
        End If
    End Sub

    Private Sub OnResetPasswordPopup(param As Object)
        ' A new popup is created for the selected user each time it opens, and the handlers are
        ' attached to that new instance only.
        Me.VendorPortalUserPasswordResetPopup = New VendorPortalUserPasswordResetPopup(SelectedVendorPortalUser.AppUserID)

        Me.VendorPortalUserPasswordResetPopup.ShowPopup = True
        AddHandler Me.VendorPortalUserPasswordResetPopup.ResetButtonPressed, AddressOf OnResetPasswordPopupClosed
        AddHandler Me.VendorPortalUserPasswordResetPopup.CancelButtonPressed, AddressOf OnCancelPasswordResetPopup
    End Sub

    Private Sub OnResetPasswordPopupClosed()
        ' Rebuilds the grid with whichever entity is loaded; after a search only one ID is
        ' non-Nothing, and with neither loaded both are passed as Nothing.
        Dim VendorID As Integer? = Nothing
        Dim VendorParentID As Integer? = Nothing

        If Not m_Vendor Is Nothing Then
            VendorID = m_Vendor.ID
        End If

        If Not m_VendorParent Is Nothing Then
            VendorParentID = m_VendorParent.ID
        End If

        GetVendorPortalUsersGridData(VendorID, VendorParentID)
    End Sub

    ''' <summary>
    ''' Cancelling needs no refresh, so this handler does nothing and the grid stays as it is.
    ''' </summary>
    Private Sub OnCancelPasswordResetPopup()
    End Sub

    Private Sub OnArchive(param As Object)
        ' The archive runs only through the ArchiveProfile callback, once the user answers the
        ' confirmation box.
        ShowMessageBox("The profile will be archived and the changes cannot be undone. Are you sure you want to proceed?", "Confirmation", MessageBoxButton.YesNo,
                       MessageBoxImage.Information, AddressOf ArchiveProfile, False)
    End Sub

    Private Sub ArchiveProfile(e As MessageBoxButtonPressedEventArgs)
        ' Any answer other than Yes leaves the user untouched.
        If (e.Result = MessageBoxResult.Yes) Then
            VendorPortalAppUser.SetVendorPortalUserArchiveFlag(True, SelectedVendorPortalUser.AppUserID)
            ' Refreshes from the parent when one is loaded, otherwise from the vendor; if neither
            ' has an ID above 0, the grid is not reloaded.
            If Not m_VendorParent Is Nothing AndAlso m_VendorParent.ID > 0 Then
                GetVendorPortalUsersGridData(Nothing, m_VendorParent.ID)
            ElseIf Not m_Vendor Is Nothing AndAlso m_Vendor.ID > 0 Then
                GetVendorPortalUsersGridData(m_Vendor.ID, Nothing)
            End If
        End If
    End Sub

    Private Sub OnAddUserPopup(param As Object)
        Dim VendorID As Integer? = Nothing
        Dim VendorParentID As Integer? = Nothing

        If Not m_Vendor Is Nothing Then
            VendorID = m_Vendor.ID
        End If

        If Not m_VendorParent Is Nothing Then
            VendorParentID = m_VendorParent.ID
        End If

        ' The popup receives both IDs so it can tell a vendor user from a corporate user; the
        ' search leaves only one of them set.
        Me.VendorPortalAddUserPopup = New VendorPortalAddUserPopup(VendorID, VendorParentID)
        Me.VendorPortalAddUserPopup.ShowPopup = True
        AddHandler Me.VendorPortalAddUserPopup.AddUserButtonPressed, AddressOf OnAddUserPopupClosed
        AddHandler Me.VendorPortalAddUserPopup.CancelButtonPressed, AddressOf OnCancelAddUserPopup
    End Sub

    Private Sub OnAddUserPopupClosed()
        ' Re-runs the whole search with the current criteria so the new user appears; this repeats
        ' the validation and can post the same status messages again.
        OnSearch(Nothing)
    End Sub

    Private Sub OnCancelAddUserPopup()
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Publishes the navigate-back event with no payload, leaving the return to the navigation
        ' manager.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Gets VendorPortalUserGrid data to show SignOn Date, Status using VendorPortal table.
    ''' Also collects UserName, Name, userProfileResponse, IsDeactivated using AppUser table.
    ''' </summary>   
    Private Sub GetVendorPortalUsersGridData(VendorID As Integer?, VendorParentID As Integer?)
        ' Declared outside the loop, so once one user's external lookup returns Nothing it stays
        ' True for every later user in the same call and widens their CanArchive test.
        Dim IsIntegration As Boolean = False
        Dim portalAppUser As New VendorPortalAppUser()
        ' The external profile lookup runs only when both security module flags are set; otherwise
        ' each row is built from AppUser data alone.
        Dim isStaffPerformConnectLoggedIn As Boolean = SecurityModule.PerformExternalAuthentication AndAlso SecurityModule.NonStaffAuthenticateExternal
        ' Rows are collected into a new collection and assigned once at the end, so the bound grid
        ' receives a single replacement notification instead of one per added row.
        Dim newVendorPortalUserGrid As New ThreadSafeObservableCollection(Of VendorPortalUsersGrid)

        For Each user In VendorPortalAppUser.GetVendorPortalAppUsers(VendorID, VendorParentID)
            ' Each portal link is resolved to its full AppUser record, which supplies the name,
            ' login date, activity, archive and authentication flags used below.
            Dim userAccount As AppUser = AppUser.GetUser(user.AppUserID)
            Dim externalUserProfile As Tuple(Of UserProfileResponse, Boolean, String, Boolean)
            If isStaffPerformConnectLoggedIn Then
                Try
                    ' The returned tuple's second item reports whether the profile was found, and
                    ' its third item carries the message shown when it was not.
                    externalUserProfile = AppUser.GetExternalUserProfileInformation(userAccount.UserName, userAccount.GUID, True)
                    If externalUserProfile IsNot Nothing Then
                        If externalUserProfile.Item2 Then ' profile found
                            Dim profileResponse As UserProfileResponse = externalUserProfile.Item1
                            '' error getting response
                        Else
                            ' One error box is shown for each user whose profile is not found, so
                            ' a list with several such users raises several boxes.
                            ShowMessageBox(externalUserProfile.Item3, "Error", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                        End If
                    Else
                        IsIntegration = True
                    End If
                Catch ex As Exception
                    ' A lookup failure becomes a warning, and the loop continues, so that user's
                    ' row is still added.
                    PostStatusMessage(ex.Message, StatusMessageTypeEnum.Warning)
                End Try
            End If

            ' Flag example: an inactive, unarchived user with no internal authentication, no
            ' forced internal authentication and IsIntegration False gives CanActivate True,
            ' CanDeactivate False, CanResetPassword False and CanArchive False, assuming update
            ' permission.
            newVendorPortalUserGrid.Add(New VendorPortalUsersGrid With {.AppUserID = user.AppUserID,
                                                                        .Name = userAccount.Person.FullName,
                                                                        .UserName = userAccount.UserName,
                                                                        .LastSignOnDate = If(userAccount.LastLoginDate Is Nothing, String.Empty, userAccount.LastLoginDate.ToString),
                                                                        .Status = If(userAccount.IsActive, "Enabled", "Disabled"),
                                                                        .EnabledButtonText = If(userAccount.IsActive, "Disable", "Enable"),
                                                                        .CanActivate = If(Not userAccount.IsActive AndAlso Not userAccount.IsArchived AndAlso CanManageVendorPortalUsers, True, False),
                                                                        .CanDeactivate = If(userAccount.IsActive AndAlso CanManageVendorPortalUsers, True, False),
                                                                        .CanResetPassword = If(userAccount.IsActive AndAlso CanManageVendorPortalUsers AndAlso (userAccount.InternalAuthentication.GetValueOrDefault OrElse userAccount.ForceInternalAuthentication), True, False),
                                                                        .CanArchive = If(Not userAccount.IsArchived AndAlso Not userAccount.IsActive AndAlso CanManageVendorPortalUsers AndAlso (userAccount.InternalAuthentication.GetValueOrDefault OrElse userAccount.ForceInternalAuthentication OrElse IsIntegration), True, False),
                                                                        .IsArchived = userAccount.IsArchived
                                                                        })
        Next
        ' Replacing the property raises VendorPortalUsersGrid, so the view rebinds to the new
        ' rows; the old collection is no longer referenced here.
        Me.VendorPortalUsersGrid = newVendorPortalUserGrid
    End Sub
#End Region
End Class
