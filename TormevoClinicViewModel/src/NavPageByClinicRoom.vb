' Lets the user pick one of the clinic rooms at the current user's selected clinic location and
' choose which navigation pages that room offers, then save the choice. Changing the selected room
' reloads the room's pages as checkable NavPage items and clears the audit details, which are
' rebuilt lazily on the next read. Checking or unchecking any loaded item marks the page dirty.
' While the page is dirty, a room change first asks the user to confirm, and the answer is handled
' in OnSelectedClinicRoomIDChanged. OutreachOrganization is a separate view model that holds an
' organization's contact fields and its site and contact-person lists.
Imports System.Windows
Imports Tormevo.Model

Public Class NavPageByClinicRoom
    Inherits ViewModelBase

    Public Property NavPages As List(Of NavPage)
        Get
            Return m_NavPages
        End Get
        Set(value As List(Of NavPage))
            m_NavPages = value
            RaisePropertyChanged("NavPages")
        End Set
    End Property
    Private m_NavPages As List(Of NavPage)

    ''' <summary>
    ''' Is 0 when the user has no selected clinic location, and then no rooms or pages are loaded.
    ''' </summary>
    Private Property ClinicID As Integer

    Public Property AuditDetailsVM As AuditDetails
        Get
            ' Built on first read after LoadClinicRoomNavPages clears it, so it always matches the
            ' currently selected room. If no room is selected, the field stays Nothing and the
            ' build is tried again on the next read.
            If (m_AuditDetailsVM Is Nothing) Then InitializeAuditDetails()
            Return m_AuditDetailsVM
        End Get
        Set(value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property
    Private m_AuditDetailsVM As AuditDetails

    Public Property ClinicRooms As Dictionary(Of Integer, String)

    Public Property SelectedClinicRoomID As Integer
        Get
            Return m_SelectedClinicRoomID
        End Get
        Set(value As Integer)
            ' The backing field changes only on the clean path. On the dirty path, the requested
            ' id travels as the message box parameter and is applied only if the user confirms.
            If (PageIsDirty = False) Then
                m_SelectedClinicRoomID = value
                RaisePropertyChanged("SelectedClinicRoomID")
                LoadClinicRoomNavPages()
            Else
                ShowMessageBox(StringTable.ValidationErrorMessages.NavPageByClinicRoom.PromptMessages.LoseChanges, "Confirm Lose Changes", MessageBoxButton.YesNo, MessageBoxImage.Question, value, AddressOf OnSelectedClinicRoomIDChanged, True, False)
                '' alert the user data will be lost                    
            End If
        End Set
    End Property
    Private m_SelectedClinicRoomID As Integer

    Public ReadOnly Property PageIsEditable As Boolean
        Get
            Return (Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        Save()
                                    End Sub,
                                    Function(a) PageIsEditable And PageIsDirty)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        Cancel()
                                    End Sub)
        End Get
    End Property

    Public Sub New()
        ' Nothing converts to 0 for an Integer, so a missing location leaves ClinicID at 0 and
        ' skips loading.
        ClinicID = If(AppUser.SelectedClinicLocation IsNot Nothing, AppUser.SelectedClinicLocation.ID, Nothing)
        If ClinicID > 0 Then
            Dim clinicRoomList As List(Of ClinicRoom) = ClinicRoom.GetByClinicID(ClinicID)
            ClinicRooms = clinicRoomList.ToDictionary(Function(e) e.ID, Function(e) e.ClinicRoomName)
            ' With no rooms, FirstOrDefault yields 0, so LoadClinicRoomNavPages sets NavPages to
            ' Nothing.
            SelectedClinicRoomID = ClinicRooms.Select(Function(e) e.Key).FirstOrDefault
        End If

        ' Pass in the Help Link path
        HelpLink = Help.Clinic_Room_Navigation
    End Sub

    Private Sub InitializeAuditDetails()

        If SelectedClinicRoomID > 0 Then
            m_AuditDetailsVM = New AuditDetails
            Dim clinicRoomItem As ClinicRoom = ClinicRoom.GetClinicRoombyID(SelectedClinicRoomID)
            m_AuditDetailsVM.CreatedDate = clinicRoomItem.CreatedDate
            m_AuditDetailsVM.CreatedByUser = AppUser.GetUser(clinicRoomItem.CreatedByAppUserID).UserName
            m_AuditDetailsVM.LastModifiedDate = clinicRoomItem.LastModifiedDate
            m_AuditDetailsVM.LastModifiedByUser = AppUser.GetUser(clinicRoomItem.LastModifiedByAppUserID).UserName
        End If

    End Sub

    Private Sub LoadClinicRoomNavPages()

        ' Setting Nothing raises the change notification, so the next read of AuditDetailsVM
        ' rebuilds it for the new room.
        AuditDetailsVM = Nothing

        If ClinicID > 0 And SelectedClinicRoomID > 0 Then
            Dim clinicRoomNavPages As List(Of NavPagesByClinicRoom) = NavPagesByClinicRoom.GetNavPages(SelectedClinicRoomID)
            Dim navPagesList As New List(Of NavPage)(clinicRoomNavPages.Count)
            For Each roomNavPage As NavPagesByClinicRoom In clinicRoomNavPages
                ' A page already in use is never editable. For example, InUse True gives Not True
                ' And PageIsEditable, which is False even when the page is editable. Selected is
                ' assigned here, before the handler below is attached, so loading does not mark
                ' the page dirty.
                Dim nvpage As New NavPage With {.NavPageID = roomNavPage.NavPageID, .Name = roomNavPage.NavPageName, .Selected = roomNavPage.Selected, .Editable = Not roomNavPage.InUse And PageIsEditable}
                navPagesList.Add(nvpage)
                ' Any later toggle of a loaded item marks the whole page dirty, which enables
                ' SaveCommand and triggers the lose-changes prompt on a room switch.
                AddHandler nvpage.SelectionChanged, Sub() PageIsDirty = True
            Next
            NavPages = navPagesList
        Else
            NavPages = Nothing
        End If

    End Sub

    Private Sub Save()

        ' Validate returns True when it finds errors, so saving proceeds only on False.
        If Validate() = False Then
            ' Only checked pages are sent, each with Selected True. Unchecked pages are left out
            ' of the list entirely.
            Dim selectedNavPages As List(Of NavPagesByClinicRoom) = (From nvp In NavPages Where nvp.Selected = True Select New NavPagesByClinicRoom() With {.NavPageID = nvp.NavPageID, .Selected = True}).ToList
            NavPagesByClinicRoom.SaveNavPages(SelectedClinicRoomID, selectedNavPages)
            ' Cleared after the save call so that SaveCommand disables again and later room
            ' changes skip the prompt.
            PageIsDirty = False
            PostStatusMessage(StringTable.ValidationErrorMessages.NavPageByClinicRoom.InformationMessages.SavedSuccess)
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    Private Sub Cancel()
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub OnSelectedClinicRoomIDChanged(ByVal arg As MessageBoxButtonPressedEventArgs)

        ' On Yes, the pending edits are discarded by clearing the dirty flag and reloading the new
        ' room's pages.
        If arg.Result = MessageBoxResult.Yes Then
            m_SelectedClinicRoomID = arg.PassedParameter
            PageIsDirty = False
            LoadClinicRoomNavPages()
        End If
        '' if they pressed NO, then just re-select the original selected tab
        RaisePropertyChanged("SelectedClinicRoomID")

    End Sub

    Private Function Validate() As Boolean

        Dim HasErrors As Boolean = False
        ' Earlier errors are cleared first, so only the current check's result is shown.
        ClearAllValidationErrors()

        Dim selectedNavPages As List(Of NavPage) = (From x In NavPages Where x.Selected = True Select x).ToList
        ' For example, three loaded pages with none checked produce a count of 0, which adds an
        ' error against "Selected" and makes Save show the error summary instead of saving.
        If selectedNavPages IsNot Nothing AndAlso selectedNavPages.Count = 0 Then

            AddValidationError("Selected", StringTable.ValidationErrorMessages.NavPageByAppointmentType.ErrorMessages.LinkNotSelected, MessageType.Erratum)
            HasErrors = True
        Else
        End If
        Return HasErrors
    End Function

    ''' <summary>
    ''' Model class for a NavPage with a UI specific Selected Property for IsChecked Binding
    ''' </summary>
    Public Class NavPage

        ''' <summary>
        ''' Protected Friend lets the enclosing view model attach a handler to this event in
        ''' LoadClinicRoomNavPages.
        ''' </summary>
        Protected Friend Event SelectionChanged()

        Public Property NavPageID As Integer
        Public Property Name As String
        Public Property Editable As Boolean

        Public Property Selected As Boolean
            Get
                Return m_Selected
            End Get
            Set(value As Boolean)
                m_Selected = value
                ' The event is raised on every assignment, even when the value is unchanged.
                RaiseEvent SelectionChanged()
            End Set
        End Property
        Private m_Selected As Boolean
    End Class

End Class

''' <summary>
''' Holds one outreach organization's identifying and contact fields, along with its related site
''' and contact-person lists.
''' </summary>
Public Class OutreachOrganization
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property
    Private m_ID As Integer
    Private m_OutreachOrganizationType As Lookup.OutreachOrganizationType
    Private m_CurrentPhysicalAddress As Address
    Private m_lkOutreachorganizationTypeId As Integer?
    Private m_ContactPersonID As Integer?
    Private m_IsMailAddressID As Integer?
    Private m_TelephoneNumberID As Integer?
    Private m_FaxNumberID As Integer?
    Private m_EmailAddress As String
    Private m_WebsiteURL As String
    Private m_Comments As String

    Public Property Name As String

    Public Property lkOutreachOrganizationTypeID As Integer?
        Set(value As Integer?)

        End Set
        Get

        End Get
    End Property

    Public Property ContactPersonID As Integer?

    Public Property IsMailAddressDifferent As Boolean?

    Public Property MailingAddressID As Integer?

    Public Property TelephoneNumberID As Integer?

    Public Property FaxNumberID As Integer?

    Public Property EmailAddress As String

    Public Property WebsiteURL As String

    Public Property Comments As String


    Public Overridable Property OutreachOrganizationSites As List(Of OutreachOrganizationSite)
        Get
            Return m_OutreachOrganizationSites
        End Get
        Set(value As List(Of OutreachOrganizationSite))
            ' The list is replaced only when a different list instance is given. No change
            ' notification is raised.
            If m_OutreachOrganizationSites IsNot value Then
                m_OutreachOrganizationSites = value
            End If
        End Set
    End Property
    Private m_OutreachOrganizationSites As List(Of OutreachOrganizationSite)

    Public Overridable Property OutreachOrganizationContactPersons As List(Of OutreachOrganizationContactPerson)
        Get
            Return m_OutreachOrganizationContactPersons
        End Get
        Set(value As List(Of OutreachOrganizationContactPerson))
            ' Same rule as the sites list: the value is assigned only on a new reference, and no
            ' change notification is raised.
            If m_OutreachOrganizationContactPersons IsNot value Then
                m_OutreachOrganizationContactPersons = value
            End If
        End Set
    End Property
    Private m_OutreachOrganizationContactPersons As List(Of OutreachOrganizationContactPerson)

End Class
