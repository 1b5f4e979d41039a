' View model for a screen that searches case files by number, open date, status, WIC ID, staff
' member and investigator, and that starts new case files either for a family or for a staff
' member. The constructor loads the staff and investigator lists and the two status choices, and
' wires the family search popup's events. Search runs as an asynchronous task: it queries the
' model, may filter by investigator, publishes a status message and turns each case file into a
' CaseFileSearchResult row. Every create path picks WICID or a staff ID from m_WICIDSelected,
' which the lookup and popup handlers set first, then publishes a navigation event that carries a
' new CaseFile view model. WICIDSelected and WICStaffSelected clear each other and the selected
' family.
Imports System.Windows.Input
Imports System.ComponentModel
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.BaseClasses
Imports Tormevo.Common.Utilities
Imports Tormevo.Common.WebServices

Public Class CaseFileSearch
    Inherits Tormevo.Clinic.ViewModel.ViewModelBase
#Region "Private Variables"
    Private m_StaffID As Nullable(Of Integer)
    Private m_WICID As String
    Private m_Staff As List(Of Model.AppUser)
    Private m_SelectedStaff As Tormevo.Model.AppUser
    Private m_SelectedStaffName As String
    ''' <summary>
    ''' Staff ID chosen in the create-case-file popup. Only OnCreateButtonPressed reads it, and only
    ''' when m_WICIDSelected is False, so OnStaffResultSelected must set it before that call.
    ''' </summary>
    Private m_SelectedStaffID As Integer
    Private m_SelectedFamily As Tormevo.Model.Family
    ''' <summary>
    ''' Starts True, so creation uses WICID until WICStaffSelected, OnNewCaseFile or
    ''' OnStaffResultSelected clears it. Several methods write this field directly, which raises no
    ''' change notification.
    ''' </summary>
    Private m_WICIDSelected As Boolean = True
    Private m_WICStaffSelected As Boolean
    Private m_LookupVisible As Boolean = True
    Private m_CreateVisible As Boolean = False
    ''' <summary>
    ''' Raw model rows from the last search, before they are turned into display rows;
    ''' OnCreateButtonPressed empties it in place.
    ''' </summary>
    Private m_CaseFiles As New List(Of Model.CaseFile)
    Private m_CaseFileNumber As String
    Private m_CaseFileCreateDate As Nullable(Of DateTime)
    Private m_CaseFileStatus As CaseFileStatus
    Private m_CaseFileStatuses As New List(Of CaseFileStatus)
    ''' <summary>
    ''' Display rows of the last search. When it is non-empty, OnPageLoad runs the search again.
    ''' </summary>
    Private m_CaseFileSearchResults As New List(Of CaseFileSearchResult)
    Private m_SelectedCaseFile As CaseFileSearchResult
    Private m_CreateCaseFilePopup As CreateCaseFilePopup
    Private m_LookupWICStaff As LookupWICStaff
    Private m_Investigators As List(Of Model.InvestigationPerson) = New List(Of Model.InvestigationPerson)()
    ''' <summary>
    ''' Starts as a blank object rather than Nothing. The search filters by investigator only when
    ''' its AppUserID is greater than zero.
    ''' </summary>
    Private m_SelectedInvestigator As Model.InvestigationPerson = New Model.InvestigationPerson
    ''' <summary>
    ''' Created when the field is declared, so the constructor can attach the popup's events before
    ''' any command runs.
    ''' </summary>
    Private m_IssueProductItemFamilySearchPopup As New IssueProductItemFamilySearch
    Private m_SelectedFamilySearchResult As Model.FamilySearch_Result
    Private m_IsSearchFamilyEnabled As Boolean
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Loaded once in the constructor. The search also uses it to turn a case file's AppUserID into
    ''' a staff name, so names appear only for users in this list.
    ''' </summary>
    Public Property Staff() As List(Of Model.AppUser)
        Get
            Return m_Staff
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of Model.AppUser))
            m_Staff = value
            RaisePropertyChanged("Staff")
        End Set
    End Property

    ''' <summary>
    ''' Setting it also sets CreateVisible: True for a staff member, False for Nothing, overwriting
    ''' whatever the other setters left there.
    ''' </summary>
    Public Property SelectedStaff() As Tormevo.Model.AppUser
        Get
            Return m_SelectedStaff
        End Get
        Set(value As Tormevo.Model.AppUser)
            m_SelectedStaff = value

            If value IsNot Nothing Then
                CreateVisible = True
            Else
                CreateVisible = False
            End If

            RaisePropertyChanged("SelectedStaff")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change notification. PopulateInvestigators adds to the existing list in
    ''' place.
    ''' </summary>
    Public Property Investigators() As List(Of Model.InvestigationPerson)
        Get
            Return m_Investigators
        End Get
        Set(value As List(Of Model.InvestigationPerson))
            m_Investigators = value

        End Set
    End Property
    ''' <summary>
    ''' Any change marks the page dirty. OnThreadedSearch and OnCreateButtonPressed reset
    ''' PageIsDirty to False.
    ''' </summary>
    Public Property SelectedInvestigator() As Model.InvestigationPerson
        Get
            Return m_SelectedInvestigator
        End Get
        Set(value As Model.InvestigationPerson)
            m_SelectedInvestigator = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedInvestigator")
        End Set
    End Property

    Public Property SelectedStaffName() As String
        Get
            Return m_SelectedStaffName
        End Get
        Set(value As String)
            m_SelectedStaffName = value
            RaisePropertyChanged("SelectedStaffName")
        End Set
    End Property

    Public Property SelectedFamily() As Model.Family
        Get
            Return m_SelectedFamily
        End Get
        Set(ByVal value As Model.Family)
            m_SelectedFamily = value
            RaisePropertyChanged("SelectedFamily")
        End Set
    End Property

    ''' <summary>
    ''' A null value hides the create action, but a non-null value does not show it.
    ''' </summary>
    Public Property StaffID() As Nullable(Of Integer)
        Get
            Return m_StaffID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_StaffID = value
            If StaffID Is Nothing Then
                CreateVisible = False
            End If
            RaisePropertyChanged("StaffID")
        End Set
    End Property

    ''' <summary>
    ''' Any change, including the clears in OnLookup and OnClear, drops SelectedFamily and hides the
    ''' create action. A new lookup must succeed before the WIC ID path shows it again.
    ''' </summary>
    Public Property WICID() As String
        Get
            Return m_WICID
        End Get
        Set(ByVal value As String)
            m_WICID = value
            SelectedFamily = Nothing
            CreateVisible = False
            RaisePropertyChanged("WICID")
        End Set
    End Property

    ''' <summary>
    ''' One half of a pair with WICIDSelected. Setting True clears the other flag's field directly
    ''' and ties CreateVisible to whether a staff member is chosen; setting False changes neither
    ''' flag. It raises notifications for both flags, CreateVisible and SelectedFamily because some
    ''' of those fields were written without their setters.
    ''' </summary>
    Public Property WICStaffSelected() As Boolean
        Get
            Return m_WICStaffSelected
        End Get
        Set(ByVal value As Boolean)
            m_WICStaffSelected = value
            If value = True Then
                m_WICIDSelected = False
                If SelectedStaff IsNot Nothing Then
                    CreateVisible = True
                Else
                    CreateVisible = False
                End If

            End If
            SelectedFamily = Nothing
            RaisePropertyChanged("WICStaffSelected")
            RaisePropertyChanged("WICIDSelected")
            RaisePropertyChanged("CreateVisible")
            RaisePropertyChanged("SelectedFamily")
        End Set
    End Property

    ''' <summary>
    ''' Setting True clears the staff flag and always hides the create action, so a WIC ID lookup
    ''' must succeed before it shows again. Either value clears SelectedFamily.
    ''' </summary>
    Public Property WICIDSelected() As Boolean
        Get
            Return m_WICIDSelected
        End Get
        Set(ByVal value As Boolean)
            m_WICIDSelected = value
            If value = True Then
                m_WICStaffSelected = False
                CreateVisible = False
            End If
            SelectedFamily = Nothing
            RaisePropertyChanged("WICStaffSelected")
            RaisePropertyChanged("WICIDSelected")
            RaisePropertyChanged("CreateVisible")
            RaisePropertyChanged("SelectedFamily")
        End Set
    End Property

    Public Property LookupVisible() As Boolean
        Get
            Return m_LookupVisible
        End Get
        Set(ByVal value As Boolean)
            m_LookupVisible = value
            RaisePropertyChanged("LookupVisible")
        End Set
    End Property

    Public Property CreateVisible() As Boolean
        Get
            Return m_CreateVisible
        End Get
        Set(ByVal value As Boolean)
            m_CreateVisible = value
            RaisePropertyChanged("CreateVisible")
        End Set
    End Property

    Public Property CaseFiles() As List(Of Tormevo.Model.CaseFile)
        Get
            Return m_CaseFiles
        End Get
        Set(ByVal value As List(Of Tormevo.Model.CaseFile))
            m_CaseFiles = value
            RaisePropertyChanged("CaseFiles")
        End Set
    End Property

    Public Property SelectedCaseFile() As CaseFileSearchResult
        Get
            Return m_SelectedCaseFile
        End Get
        Set(ByVal value As CaseFileSearchResult)
            m_SelectedCaseFile = value
            RaisePropertyChanged("SelectedCaseFile")
        End Set
    End Property

    Public Property CaseFileNumber() As String
        Get
            Return m_CaseFileNumber
        End Get
        Set(ByVal value As String)
            m_CaseFileNumber = value
            RaisePropertyChanged("CaseFileNumber")
        End Set
    End Property

    Public Property CaseFileCreateDate() As Nullable(Of DateTime)
        Get
            Return m_CaseFileCreateDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            m_CaseFileCreateDate = value
            RaisePropertyChanged("CaseFileCreateDate")
        End Set
    End Property

    Public Property CaseFileStatus() As CaseFileStatus
        Get
            Return m_CaseFileStatus
        End Get
        Set(ByVal value As CaseFileStatus)
            m_CaseFileStatus = value
            RaisePropertyChanged("CaseFileStatus")
        End Set
    End Property

    Public Property CaseFileStatuses() As List(Of CaseFileStatus)
        Get
            Return m_CaseFileStatuses
        End Get
        Set(ByVal value As List(Of CaseFileStatus))
            m_CaseFileStatuses = value
            RaisePropertyChanged("CaseFileStatuses")
        End Set
    End Property

    Public Property CaseFileSearchResults() As List(Of CaseFileSearchResult)
        Get
            Return m_CaseFileSearchResults
        End Get
        Set(ByVal value As List(Of CaseFileSearchResult))
            m_CaseFileSearchResults = value
            RaisePropertyChanged("CaseFileSearchResults")
        End Set
    End Property

    Public Property CreateCaseFilePopup() As CreateCaseFilePopup
        Get
            Return m_CreateCaseFilePopup
        End Get
        Set(ByVal value As CreateCaseFilePopup)
            m_CreateCaseFilePopup = value
            RaisePropertyChanged("CreateCaseFilePopup")
        End Set
    End Property

    Public Property LookupWICStaff() As LookupWICStaff
        Get
            Return m_LookupWICStaff
        End Get
        Set(value As LookupWICStaff)
            m_LookupWICStaff = value
            RaisePropertyChanged("LookupWICStaff")
        End Set
    End Property
    Public Property IssueProductItemFamilySearchPopup() As IssueProductItemFamilySearch
        Get
            Return m_IssueProductItemFamilySearchPopup
        End Get
        Set(ByVal value As IssueProductItemFamilySearch)
            m_IssueProductItemFamilySearchPopup = value
            RaisePropertyChanged("IssueProductItemFamilySearchPopup")
        End Set
    End Property
    ''' <summary>
    ''' This and the other SelectedFamily* read-only properties are computed from
    ''' SelectedFamilySearchResult. Its setter raises their change notifications.
    ''' </summary>
    Public ReadOnly Property SelectedFamilyWICID() As String
        Get
            If SelectedFamilySearchResult IsNot Nothing Then
                Return SelectedFamilySearchResult.WicID
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' The property is declared Integer, so returning Nothing gives 0. Callers cannot tell "no
    ''' selection" from ID 0 without IsFamilySearchResultSelected.
    ''' </summary>
    Public ReadOnly Property SelectedFamilyID() As Integer
        Get
            If SelectedFamilySearchResult IsNot Nothing Then
                Return SelectedFamilySearchResult.FamilyID
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedFamilyName() As String
        Get
            If SelectedFamilySearchResult IsNot Nothing Then
                ' Appends " Family" to the last name of the selected search result.
                Return SelectedFamilySearchResult.LastName + " Family"
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' A private computed property named like a field. Every read calls GetCurrentPhysicalAddress
    ''' again, so each address getter below makes several calls. It needs both the search result and
    ''' its Family to be non-null.
    ''' </summary>
    Private ReadOnly Property m_SelectedFamilyAddress As Model.Address
        Get
            If SelectedFamilySearchResult IsNot Nothing AndAlso SelectedFamilySearchResult.Family IsNot Nothing Then
                Return SelectedFamilySearchResult.Family.GetCurrentPhysicalAddress()
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Joins the two street lines with a comma only when the second is non-empty. For example, "12
    ''' Main St" and "Apt 4" give "12 Main St, Apt 4", and an empty second line gives "12 Main St".
    ''' </summary>
    Public ReadOnly Property SelectedFamilyStreetAddress() As String
        Get
            If m_SelectedFamilyAddress IsNot Nothing Then
                Dim Street As String = m_SelectedFamilyAddress.StreetAddress1
                If Not String.IsNullOrEmpty(m_SelectedFamilyAddress.StreetAddress2) Then
                    Street += ", " + m_SelectedFamilyAddress.StreetAddress2
                End If
                Return Street
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The zip is appended only inside the State check, so without a State the result is the city
    ''' alone. For example, city "Springfield", state "IL" and zip "62701" give "Springfield, IL
    ''' 62701".
    ''' </summary>
    Public ReadOnly Property SelectedFamilyCityStateZip() As String
        Get
            If m_SelectedFamilyAddress IsNot Nothing Then
                Dim CityState As String = m_SelectedFamilyAddress.City
                If m_SelectedFamilyAddress.State IsNot Nothing Then
                    CityState = CityState + ", " + m_SelectedFamilyAddress.State.Abbreviation
                    CityState = CityState + " " + m_SelectedFamilyAddress.ZipCode
                End If
                Return CityState
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Raises a notification for every derived SelectedFamily* property, because bindings to those
    ''' read-only values refresh only through these calls. Any new derived property needs its own
    ''' notification here.
    ''' </summary>
    Public Property SelectedFamilySearchResult() As Model.FamilySearch_Result
        Get
            Return m_SelectedFamilySearchResult
        End Get
        Set(ByVal value As Model.FamilySearch_Result)
            m_SelectedFamilySearchResult = value
            RaisePropertyChanged("SelectedFamilySearchResult")
            RaisePropertyChanged("SelectedFamilyStreetAddress")
            RaisePropertyChanged("SelectedFamilyCityStateZip")
            RaisePropertyChanged("SelectedFamilyName")
            RaisePropertyChanged("SelectedFamilyID")
            RaisePropertyChanged("IsFamilySearchResultSelected")
            RaisePropertyChanged("SelectedFamilyWICID")
        End Set
    End Property
    Public ReadOnly Property IsFamilySearchResultSelected() As Boolean
        Get
            Return SelectedFamilySearchResult IsNot Nothing
        End Get
    End Property
    Public Property IsSearchFamilyEnabled() As Boolean
        Get
            Return m_IsSearchFamilyEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsSearchFamilyEnabled = value
            RaisePropertyChanged("IsSearchFamilyEnabled")
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Staff must be loaded before any search, because result rows look up staff names in it.
    ''' </summary>
    Public Sub New()
        'Get Staff
        Me.Staff = Model.AppUser.GetWICStaff
        ' Appends to m_Investigators, which is set to an empty list where it is declared.
        PopulateInvestigators()
        Dim CaseFileStatus1 As New CaseFileStatus
        Dim CaseFileStatus2 As New CaseFileStatus
        ' These two fixed strings match the Status text that the search assigns to its rows. The
        ' search passes the chosen one to GetCaseFiles.
        CaseFileStatus1.Status = "Active"
        CaseFileStatus2.Status = "Closed"
        Me.CaseFileStatuses.Add(CaseFileStatus1)
        Me.CaseFileStatuses.Add(CaseFileStatus2)
        ' Attached once, to the popup instance that lives as long as this view model.
        ' OnNewFamilyCaseFile only reopens it.
        AddHandler Me.IssueProductItemFamilySearchPopup.SelectedParticipant, AddressOf OnSearchResultSelected
        AddHandler Me.IssueProductItemFamilySearchPopup.OnCanceledClicked, AddressOf OnSearchCanceled
    End Sub


#End Region
#Region "Commands"
    ''' <summary>
    ''' Each read returns a new RelayCommand. Every command except Clear, CancelCommand and
    ''' PageLoadCommand gets its CanExecute from the same SecurityManager.HasAccess check on code
    ''' 60061.
    ''' </summary>
    Public ReadOnly Property Lookup As ICommand
        Get
            Return New RelayCommand(AddressOf OnLookup,
                                                Function(a)
                                                    Return SecurityManager.HasAccess(60061, True)
                                                End Function)
        End Get
    End Property
    Public ReadOnly Property LookupWICStaffPopup() As ICommand
        Get
            Return New RelayCommand(AddressOf OnLookupWICStaff,
                                                Function(a)
                                                    Return SecurityManager.HasAccess(60061, True)
                                                End Function)
        End Get
    End Property
    Public ReadOnly Property Create As ICommand
        Get
            Return New RelayCommand(AddressOf OnCreate,
                                            Function(a)
                                                Return SecurityManager.HasAccess(60061, True)
                                            End Function)
        End Get
    End Property
    Public ReadOnly Property Search As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch,
                                                Function(a)
                                                    Return SecurityManager.HasAccess(60061, True)
                                                End Function)

        End Get
    End Property
    Public ReadOnly Property Clear As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property
    Public ReadOnly Property OpenCaseFile As ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectCaseFile,
                                                Function(a)
                                                    Return SecurityManager.HasAccess(60061, True)
                                                End Function)
        End Get
    End Property
    Public ReadOnly Property NewCaseFile As ICommand
        Get
            Return New RelayCommand(AddressOf OnNewCaseFile,
                                                Function(a)
                                                    Return SecurityManager.HasAccess(60061, True)
                                                End Function)
        End Get
    End Property
    Public ReadOnly Property NewFamilyCaseFile As ICommand
        Get
            Return New RelayCommand(AddressOf OnNewFamilyCaseFile,
                                                Function(a)
                                                    Return SecurityManager.HasAccess(60061, True)
                                                End Function)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property

#End Region
#Region "Commands Execute"
    ''' <summary>
    ''' Turns each AppUser returned for permission code 60095 into an InvestigationPerson with its
    ''' ID and full name. That AppUserID is later matched against CaseInvestigator.AppUserID in the
    ''' search.
    ''' </summary>
    Private Sub PopulateInvestigators()
        Dim _ListAppUser As List(Of Model.AppUser) = Tormevo.Model.Investigation.GetAppUsersAppPermission(60095)
        For Each _Item As Tormevo.Model.AppUser In _ListAppUser
            Dim _NewItem As New Model.InvestigationPerson
            _NewItem.AppUserID = _Item.ID
            _NewItem.FullName = _Item.Person.FullName
            Me.Investigators.Add(_NewItem)
        Next
    End Sub
    ''' <summary>
    ''' Validation errors are cleared first, so a message from an earlier lookup does not stay on
    ''' screen.
    ''' </summary>
    Private Sub OnLookup(ByVal NavigateTo As Object)
        Me.ClearAllValidationErrors()
        Me.IsValidationErrorSummaryVisible = False

        'Lookup family by WIC ID
        If Len(Trim(WICID)) > 0 Then
            SelectedFamily = Tormevo.Model.Family.GetFamily(WICID)
            If SelectedFamily IsNot Nothing Then
                ' Sets the field directly, so WICIDSelected raises no notification here.
                m_WICIDSelected = True
                CreateVisible = True
            Else
                'popup 
                Dim strMsg As String
                strMsg = String.Format(StringTable.CaseFile.InformationalMessages.InvalidWICID, WICID)
                Me.ShowMessageBox(strMsg, "Invalid WIC ID", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information, Nothing, False)
                ' The WICID setter also clears SelectedFamily and hides the create action.
                WICID = Nothing
                CreateVisible = False
            End If ' SelectedFamily
        Else
            CreateVisible = False
            SelectedFamily = Nothing
            ' The validation key "CreateCaseFile" groups this error in the summary that the next
            ' line shows.
            Me.AddValidationError("CreateCaseFile", StringTable.CaseFile.ValidationErrorMessages.WICIDIsRequired, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True

        End If ' Len(Trim(WICID)) > 0
    End Sub
    ''' <summary>
    ''' Runs the search again only when earlier results exist. This refreshes the rows when the page
    ''' is shown again with the same criteria; a first load with no rows does nothing.
    ''' </summary>
    Public Sub OnPageLoad(e As Object)
        If Me.CaseFileSearchResults IsNot Nothing AndAlso Me.CaseFileSearchResults.Any Then
            ' Going through the command sends the search through OnSearch, so it still runs
            ' asynchronously.
            Me.Search.Execute(Nothing)
        End If
    End Sub
    ''' <summary>
    ''' A new popup is built on each call with permission code 20093. OnSelectButtonPressed receives
    ''' the staff member chosen in it.
    ''' </summary>
    Private Sub OnLookupWICStaff(NavigateTo As Object)
        'Show popup
        Me.LookupWICStaff = New LookupWICStaff
        Me.LookupWICStaff.AppPermissionCode = 20093
        Me.LookupWICStaff.ShowPopup = True
        AddHandler Me.LookupWICStaff.SelectButtonPressed, AddressOf OnSelectButtonPressed

    End Sub
    ''' <summary>
    ''' Uses WICID when m_WICIDSelected is set; otherwise it reads SelectedStaff.ID, which needs a
    ''' selected staff member. Unlike OnCreateButtonPressed, it leaves the search fields and
    ''' PageIsDirty unchanged.
    ''' </summary>
    Private Sub OnCreate(ByVal NavigateTo As Object)
        Dim CaseFile As CaseFile
        Dim CaseFileModel As Model.CaseFile
        If m_WICIDSelected Then
            CaseFileModel = Model.CaseFile.CreateCaseFile(WICID)
        Else
            CaseFileModel = Model.CaseFile.CreateCaseFile(SelectedStaff.ID)
        End If
        ' The message uses the number on the newly created model and is published before
        ' navigation.
        Dim _Message As String = String.Format(StringTable.CaseFile.InformationalMessages.OpenSuccess, CaseFileModel.CaseFileNumber)
        Dim _args As Events.StatusMessageEventArgs = New Events.StatusMessageEventArgs(_Message, Events.StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(_args)
        CaseFile = New CaseFile(CaseFileModel)
        Dim navPayload As Events.NavMgrNavigationPayload
        navPayload = New Events.NavMgrNavigationPayload()
        navPayload.View = "CaseFile"
        navPayload.ViewModel = CaseFile
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navPayload)

    End Sub
    ''' <summary>
    ''' Each reset goes through its setter. Clearing WICID and SelectedStaff hides the create action
    ''' and drops SelectedFamily, and clearing SelectedInvestigator marks the page dirty. The result
    ''' lists are not touched.
    ''' </summary>
    Private Sub OnClear(ByVal NavigateTo As Object)
        SelectedStaff = Nothing
        CaseFileStatus = Nothing
        CaseFileNumber = ""
        CaseFileCreateDate = Nothing
        WICID = ""
        SelectedStaffName = ""
        SelectedInvestigator = Nothing
    End Sub
    Private Sub OnSearch(ByVal NavigateTo As Object)
        ' Passes OnThreadedSearch and the command parameter as a tuple to the base class's
        ' asynchronous task runner.
        Me.StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, NavigateTo))
    End Sub
    Private Sub OnThreadedSearch(ByVal Obj As Object)
        ' IsPageLoading is True for the whole search and set back to False at the end. The result
        ' rows are emptied up front, so an empty search leaves no old rows behind.
        Me.IsPageLoading = True
        Me.CaseFileSearchResults = New List(Of CaseFileSearchResult)
        Me.PageIsDirty = False
        Dim StaffMemberID As Integer
        If SelectedStaff IsNot Nothing Then
            StaffMemberID = SelectedStaff.ID
        Else
            ' With no staff chosen, the query receives a Nullable holding 0, not Nothing.
            StaffMemberID = 0
        End If

        Dim InvetigatorUserID As Integer = 0
        If SelectedInvestigator IsNot Nothing Then
            InvetigatorUserID = Me.SelectedInvestigator.AppUserID
        End If

        Dim CaseFileStatusStr As String = String.Empty
        If CaseFileStatus IsNot Nothing Then
            CaseFileStatusStr = CaseFileStatus.Status
        End If
        ' The query filters on number, date, status, WIC ID and staff. The investigator filter is
        ' applied afterward, in memory.
        CaseFiles = Model.CaseFile.GetCaseFiles(CaseFileNumber, CaseFileCreateDate, CaseFileStatusStr, WICID, New Nullable(Of Integer)(StaffMemberID))
        ' For each case file, only the investigators of its first CaseInvestigation are fetched,
        ' with one model call per file. A file is kept when any of them has the chosen AppUserID.
        If InvetigatorUserID > 0 Then
            Dim CaseFileInvestigators As New List(Of Model.CaseFile)
            For Each itm As Model.CaseFile In CaseFiles
                If itm.CaseInvestigations(0) IsNot Nothing Then
                    Dim CaseInv As List(Of Model.CaseInvestigator) = Model.CaseInvestigation.GetInvestigators(itm.CaseInvestigations(0).ID)
                    If CaseInv.Where(Function(_investigator) _investigator.AppUserID = InvetigatorUserID).Count > 0 Then
                        CaseFileInvestigators.Add(itm)
                    End If
                End If
            Next
            Me.CaseFiles = CaseFileInvestigators
        End If
        Dim msgText As String
        If CaseFiles.Count > 0 Then
            ' The result count fills the SearchResults template; for example, three files give
            ' that message with 3.
            msgText = String.Format(StringTable.CaseFile.InformationalMessages.SearchResults, CaseFiles.Count)
            Dim CaseMsgArgs As Events.StatusMessageEventArgs = New Events.StatusMessageEventArgs(msgText, Events.StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(CaseMsgArgs)
        Else
            Dim strMsg As String = "No results found."
            Dim args As Events.StatusMessageEventArgs = New Events.StatusMessageEventArgs(strMsg, Events.StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(args)
        End If
        Dim ListCaseFilesSearchResults As New List(Of CaseFileSearchResult)

        If CaseFiles.Count > 0 Then
            For Each ItemCaseFileSearchResult As Model.CaseFile In CaseFiles
                Dim NewCaseFileSearchResult As New CaseFileSearchResult

                With NewCaseFileSearchResult
                    .CaseFileID = ItemCaseFileSearchResult.ID
                    .CaseFileNumber = ItemCaseFileSearchResult.CaseFileNumber
                    ' The WIC ID column shows the ID with parent/guardian 1's full name in
                    ' parentheses, such as "X(Full Name)". This needs one family lookup per row.
                    If Len(Trim(ItemCaseFileSearchResult.WICID)) > 0 Then
                        Dim TempFamily As Model.Family
                        TempFamily = Model.Family.GetFamily(ItemCaseFileSearchResult.WICID)
                        .WICID = ItemCaseFileSearchResult.WICID & "(" & TempFamily.ParentGuardian1.FullName & ")"
                    End If
                    If ItemCaseFileSearchResult.AppUserID IsNot Nothing Then
                        ' Staff with no match in the Staff list leave WICStaff unset.
                        Dim ct As Model.AppUser = Staff.Where(Function(_item) _item.ID = ItemCaseFileSearchResult.AppUserID).FirstOrDefault
                        If ct IsNot Nothing Then
                            .WICStaff = ct.Person.FullName
                        End If
                    End If

                    .OpenDate = ItemCaseFileSearchResult.DateOpened
                    ' Status is worked out from DateClosed alone: any close date gives "Closed"
                    ' with that date, otherwise "Active".
                    If ItemCaseFileSearchResult.DateClosed IsNot Nothing Then
                        .ClosedDate = ItemCaseFileSearchResult.DateClosed
                        .Status = "Closed"
                    Else
                        .Status = "Active"
                    End If

                    'Populate CivilRightsIndicator field, if any casefile investigation record is marked as civil rights complaint
                    For Each caseInvestigation As Model.CaseInvestigation In ItemCaseFileSearchResult.CaseInvestigations
                        Dim civilRightsIndicator As Boolean = caseInvestigation.CivilRightsIndicator
                        'Set CivilRightsIndicator to True if any CaseFileSearchResult.CaseInvestigations has CivilRightsIndicator as True 
                        If (civilRightsIndicator = True) Then
                            .CivilRightsIndicator = True
                        End If
                    Next
                End With
                ListCaseFilesSearchResults.Add(NewCaseFileSearchResult)
            Next

            ' Set only when rows exist. Otherwise the empty list from the start of the search
            ' stays, so OnPageLoad will not search again.
            Me.CaseFileSearchResults = ListCaseFilesSearchResults

        Else
            ' The invalid-number message box appears only when nothing was found and the case file
            ' number was the only criterion among number, date, status, WIC ID and staff. If any
            ' other of these was set, the user sees only the "No results found." status. The
            ' investigator choice is not part of this check.
            If Trim(CaseFileNumber).Length > 0 And CaseFileCreateDate Is Nothing And Trim(CaseFileStatusStr).Length = 0 And String.IsNullOrEmpty(WICID) And StaffMemberID = 0 Then  'Fields are empty

                Dim msgtext1 As String
                msgtext1 = String.Format(StringTable.CaseFile.InformationalMessages.InvalidCaseFileNumber, CaseFileNumber)
                Me.ShowMessageBox(msgtext1, "Invalid Case File Number", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information, Nothing, False)
            End If
        End If
        Me.IsPageLoading = False
    End Sub
    ''' <summary>
    ''' Loads the full case file by ID instead of using the display row, then builds a CaseFile view
    ''' model for navigation.
    ''' </summary>
    Private Sub OnSelectCaseFile(ByVal NavigateTo As Object)
        'Load the selected case file in page viewmodel
        If SelectedCaseFile Is Nothing Then
            Exit Sub
        End If
        Dim oCaseFileModel As Model.CaseFile = Model.CaseFile.GetCaseFile(SelectedCaseFile.CaseFileID)
        Dim ViewModelCaseFile As CaseFile = New CaseFile(oCaseFileModel)
        Dim navPayload As Events.NavMgrNavigationPayload = New Events.NavMgrNavigationPayload()
        navPayload.View = "CaseFile"
        navPayload.ViewModel = ViewModelCaseFile
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navPayload)
    End Sub
    ''' <summary>
    ''' A new popup is built on each call with permission code 20093. m_WICIDSelected is cleared so
    ''' that the create it triggers uses the staff ID.
    ''' </summary>
    Private Sub OnNewCaseFile(ByVal NavigateTo As Object)
        ' Popup form to create case file with case file number being generated automatically.
        ' Create page consolidates search and create functionality
        Me.CreateCaseFilePopup = New CreateCaseFilePopup
        Me.CreateCaseFilePopup.AppPermissionCode = 20093
        Me.CreateCaseFilePopup.ShowPopup = True
        m_WICIDSelected = False
        AddHandler Me.CreateCaseFilePopup.CreateButtonPressed, AddressOf OnStaffResultSelected

    End Sub

    Private Sub OnStaffResultSelected(ByVal _SelectedStaff As Tormevo.Model.AppUser)

        ' The popup is closed and the staff ID stored before creation, because
        ' OnCreateButtonPressed reads m_SelectedStaffID.
        Me.CreateCaseFilePopup.ShowPopup = False
        m_WICIDSelected = False

        m_SelectedStaffID = _SelectedStaff.ID

        Call OnCreateButtonPressed()

    End Sub
    ''' <summary>
    ''' Reopens the single popup whose events the constructor wired. With OnCancelRaiseEvent set,
    ''' Cancel calls OnSearchCanceled, which closes it.
    ''' </summary>
    Private Sub OnNewFamilyCaseFile(ByVal NavigateTo As Object)
        'Update the new case file button to bring up the family search lookup popup 
        IssueProductItemFamilySearchPopup.ShowActive = False
        IssueProductItemFamilySearchPopup.OnCancelRaiseEvent = True
        IssueProductItemFamilySearchPopup.IsShowActiveOnlyFilterAvailable = False
        IssueProductItemFamilySearchPopup.ShowPopup = True
    End Sub
    Private Sub OnSearchResultSelected(ByVal Participant As Model.FamilySearch_Result)
        Me.SelectedFamilySearchResult = Participant
        IssueProductItemFamilySearchPopup.ShowPopup = False
        Me.PostStatusMessage("Family selected successfully.")
        ' The WICID setter clears SelectedFamily and hides the create action. m_WICIDSelected is
        ' set afterward so that OnCreateButtonPressed takes the WIC ID path with this family's ID.
        WICID = Participant.WicID
        m_WICIDSelected = True
        Me.OnCreateButtonPressed()
    End Sub
    Private Sub OnSearchCanceled()
        IssueProductItemFamilySearchPopup.ShowPopup = False
    End Sub
    Private Sub OnCancel(ByVal value As Object)
        ' Publishes a back-navigation request with no payload.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Shared by the staff popup and the family popup. WICID must be read for creation before the
    ''' clears below reset it to an empty string.
    ''' </summary>
    Private Sub OnCreateButtonPressed()
        Dim CaseFile As CaseFile
        Dim CaseFileModel As Model.CaseFile

        If m_WICIDSelected Then
            CaseFileModel = Model.CaseFile.CreateCaseFile(WICID)
        Else
            CaseFileModel = Model.CaseFile.CreateCaseFile(m_SelectedStaffID)
        End If
        ' The criteria are cleared before navigation, so the search form is blank when the user
        ' returns.
        SelectedStaff = Nothing
        CaseFileStatus = Nothing
        CaseFileNumber = ""
        CaseFileCreateDate = Nothing
        WICID = ""
        SelectedStaffName = ""
        SelectedInvestigator = Nothing
        ' CaseFileSearchResults is not reset here. If it held rows, OnPageLoad runs the search
        ' again with the cleared criteria.
        CaseFiles.Clear()
        Dim _Message As String = String.Format(StringTable.CaseFile.InformationalMessages.OpenSuccess, CaseFileModel.CaseFileNumber)
        Dim _args As Events.StatusMessageEventArgs = New Events.StatusMessageEventArgs(_Message, Events.StatusMessageTypeEnum.Informational)

        EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(_args)
        ' Reset because clearing SelectedInvestigator just above marked the page dirty.
        Me.PageIsDirty = False

        CaseFile = New CaseFile(CaseFileModel)

        Dim navPayload As Events.NavMgrNavigationPayload
        navPayload = New Events.NavMgrNavigationPayload()
        navPayload.View = "CaseFile"
        navPayload.ViewModel = CaseFile

        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navPayload)

    End Sub
    ''' <summary>
    ''' A null selection clears the staff name. Either way, the SelectedStaff setter updates
    ''' CreateVisible.
    ''' </summary>
    Private Sub OnSelectButtonPressed(ByVal _staff As Tormevo.Model.AppUser)
        If _staff IsNot Nothing Then
            SelectedStaff = _staff
            SelectedStaffName = _staff.Person.FullName
        Else
            SelectedStaff = _staff
            SelectedStaffName = ""
        End If
    End Sub
#End Region
End Class
