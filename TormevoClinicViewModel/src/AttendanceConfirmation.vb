' Backs a popup that confirms which vendors attended or registered for one staff event, and lets
' the user attach scanned class rosters. At construction, vendor search results become two lists,
' invitees and still-available vendors, and each vendor is matched against the event's existing
' training histories. Adding an attendee validates the selection and then moves that item from the
' available list to the sorted attendee list. Any item edit or move marks the page dirty. On
' close, attendees are converted back into training histories. Scanning works on a freshly fetched
' copy of the event, which the completion callback then saves.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Model

Public Class AttendanceConfirmation
    Inherits PopupBase

#Region "Properties"

    ''' <summary>
    ''' The attendee list is replaced by a re-sorted collection each time an attendee is added, so
    ''' bindings see a new instance raised through this property rather than collection-change
    ''' events.
    ''' </summary>
    Private m_VendorAttendees As Collections.ObjectModel.ObservableCollection(Of AttendanceConfirmationItem)
    Public Property VendorAttendees() As Collections.ObjectModel.ObservableCollection(Of AttendanceConfirmationItem)
        Get
            Return m_VendorAttendees
        End Get
        Set(ByVal value As Collections.ObjectModel.ObservableCollection(Of AttendanceConfirmationItem))
            m_VendorAttendees = value
            RaisePropertyChanged("VendorAttendees")
        End Set
    End Property

    ''' <summary>
    ''' The event given to the constructor; its histories seed the item flags, and its ID and
    ''' scanned documents drive the scanning code.
    ''' </summary>
    Private m_StaffEvent As Tormevo.Model.StaffEvent

    ''' <summary>
    ''' The vendor chosen for adding; Validate requires it to be set, and OnAddAttendee clears it
    ''' after moving it.
    ''' </summary>
    Private m_AttendeeVendor As AttendanceConfirmationItem
    Public Property AttendeeVendor() As AttendanceConfirmationItem
        Get
            Return m_AttendeeVendor
        End Get
        Set(ByVal value As AttendanceConfirmationItem)
            m_AttendeeVendor = value
            RaisePropertyChanged("AttendeeVendor")
        End Set
    End Property

    Private m_AttendeeTitle As String
    Public Property AttendeeTitle() As String
        Get
            Return m_AttendeeTitle
        End Get
        Set(ByVal value As String)
            m_AttendeeTitle = value
            RaisePropertyChanged("AttendeeTitle")
        End Set
    End Property

    Private m_AttendeeName As String
    Public Property AttendeeName() As String
        Get
            Return m_AttendeeName
        End Get
        Set(ByVal value As String)
            m_AttendeeName = value
            RaisePropertyChanged("AttendeeName")
        End Set
    End Property

    Private m_AttendeePhone As String
    Public Property AttendeePhone() As String
        Get
            Return m_AttendeePhone
        End Get
        Set(ByVal value As String)
            m_AttendeePhone = value
            RaisePropertyChanged("AttendeePhone")
        End Set
    End Property

    Private m_AvailableVendors As Collections.ObjectModel.ObservableCollection(Of AttendanceConfirmationItem)
    Public Property AvailableVendors() As Collections.ObjectModel.ObservableCollection(Of AttendanceConfirmationItem)
        Get
            Return m_AvailableVendors
        End Get
        Set(ByVal value As Collections.ObjectModel.ObservableCollection(Of AttendanceConfirmationItem))
            m_AvailableVendors = value
            RaisePropertyChanged("AvailableVendors")
        End Set
    End Property

    Private m_TrainingHistories As Collections.ObjectModel.ObservableCollection(Of VendorTrainingEventHistory)
    Public Property TrainingHistories() As Collections.ObjectModel.ObservableCollection(Of VendorTrainingEventHistory)
        Get
            Return m_TrainingHistories
        End Get
        Set(ByVal value As Collections.ObjectModel.ObservableCollection(Of VendorTrainingEventHistory))
            m_TrainingHistories = value
            RaisePropertyChanged("TrainingHistories")
        End Set
    End Property

    Private m_UploadFilePopup As UploadFilePopup
    Public Property UploadFilePopup() As UploadFilePopup
        Get
            Return m_UploadFilePopup
        End Get
        Set(ByVal value As UploadFilePopup)
            m_UploadFilePopup = value
            RaisePropertyChanged("UploadFilePopup")
        End Set
    End Property

    ''' <summary>
    ''' Computed as "available list is non-empty" in LoadData and OnAddAttendee; the setter raises
    ''' no notification, so OnAddAttendee raises this name itself.
    ''' </summary>
    Private m_VendorsAvailable As Boolean
    Public Property VendorsAvailable() As Boolean
        Get
            Return m_VendorsAvailable
        End Get
        Set(ByVal value As Boolean)
            m_VendorsAvailable = value
        End Set
    End Property

    Private m_PendingVendor As Model.Vendor
    Public Property PendingVendor() As Model.Vendor
        Get
            Return m_PendingVendor
        End Get
        Set(ByVal value As Model.Vendor)
            m_PendingVendor = value
        End Set
    End Property

    Private m_AuthorizationStep As VendorAuthorizationStep
    Public Property AuthorizationStep() As VendorAuthorizationStep
        Get
            Return m_AuthorizationStep
        End Get
        Set(ByVal value As VendorAuthorizationStep)
            m_AuthorizationStep = value
        End Set
    End Property


    ''' <summary>
    ''' ScanningDialogsVM stores all scanned docs.  Injected in a Container Control to access commands and properties.
    ''' </summary>
    Private m_ScanningDialogsVM As New ScanningDialogsControlVM
    Public ReadOnly Property ScanningDialogsVM() As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    ''' <summary>
    ''' Holds the event returned by GetTrainingEventScannedDocuments; OnScanDocumentComplete saves
    ''' this copy's list, so OpenScanDialog must have run first.
    ''' </summary>
    Private Property StaffEventCopy As StaffEvent

#End Region

#Region "Constructor"

    Public Sub New(ByVal StaffEvent As Tormevo.Model.StaffEvent, ByVal VendorInvitees As List(Of VendorSearchResult), ByVal AvailableVendors As List(Of VendorSearchResult))
        LoadData(StaffEvent, VendorInvitees, AvailableVendors)
        ' Loading only builds items and attaches handlers, so the page starts clean; later item
        ' edits or added attendees set it dirty.
        PageIsDirty = False
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' For each search result, looks up a history with the same VendorID in the event. With no
    ''' match, the item gets ID 0 and both flags False; otherwise it copies the history's ID and
    ''' flags. For example, vendor 7 with a history marked Attended yields an item with Attended
    ''' True. A Nothing or empty list gives an empty collection, never Nothing.
    ''' </summary>
    Private Function CreateObservableCollection(ByVal StaffEvent As Tormevo.Model.StaffEvent, ByVal Items As List(Of VendorSearchResult)) As ObjectModel.ObservableCollection(Of AttendanceConfirmationItem)
        Dim Collection As New ObjectModel.ObservableCollection(Of AttendanceConfirmationItem)
        If (Items IsNot Nothing) AndAlso (Items.Count > 0) Then
            For Each Item As VendorSearchResult In Items
                Dim VendorID As Integer = Item.ID
                ' If the event holds several histories for one vendor, the first one wins.
                Dim Participant As VendorTrainingEventHistory = StaffEvent.VendorTrainingEventHistories.Where(Function(h As VendorTrainingEventHistory) h.VendorID = VendorID).FirstOrDefault
                If Participant Is Nothing Then
                    Dim ConfirmationItem As New AttendanceConfirmationItem(Item, StaffEvent.ID)
                    ' Every item's property changes route to OnChildPropertyChanged, which marks
                    ' the page dirty.
                    AddHandler ConfirmationItem.PropertyChanged, AddressOf OnChildPropertyChanged
                    Collection.Add(ConfirmationItem)
                Else
                    Dim ConfirmationItem As New AttendanceConfirmationItem(Item, Participant)
                    AddHandler ConfirmationItem.PropertyChanged, AddressOf OnChildPropertyChanged
                    Collection.Add(ConfirmationItem)
                End If
            Next
        End If
        Return Collection
    End Function

    Private Sub LoadData(ByVal StaffEvent As Tormevo.Model.StaffEvent, ByVal VendorInvitees As List(Of VendorSearchResult), ByVal AvailableVendors As List(Of VendorSearchResult))
        m_StaffEvent = StaffEvent
        m_VendorAttendees = CreateObservableCollection(StaffEvent, VendorInvitees)
        m_AvailableVendors = CreateObservableCollection(StaffEvent, AvailableVendors)
        m_VendorsAvailable = m_AvailableVendors.Count > 0
        ' The roster list button is enabled only when the event already has scanned documents and
        ' the user has update access to the scanned documents module; the field is set directly,
        ' with no notification, during construction.
        m_IsScannedDocumentListButtonEnabled = m_StaffEvent.ScannedDocuments.Count > 0 AndAlso SecurityManager.HasUpdateAccess(SecurableModule.PC_SCANNED_DOCUMENTS, True)

    End Sub

#End Region

#Region "ScanningDialogsControlVM related code"

    Public Event ScannedDocumentSaved()

    Public ReadOnly Property AddAttendeeCommand As ICommand
        Get

            ' Each read builds a new RelayCommand wrapping the handler.
            Return New RelayCommand(AddressOf OnAddAttendee)
        End Get
    End Property

    Public ReadOnly Property ViewClassRosterCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf ViewClassRoster)
        End Get
    End Property
    Public ReadOnly Property ScanClassRosterCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf ScanClassRoster)
        End Get
    End Property

    Private m_IsScannedDocumentListButtonEnabled As Boolean
    Public Property IsScannedDocumentListButtonEnabled() As Boolean
        Get
            Return m_IsScannedDocumentListButtonEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Returns early when the value is unchanged, so no redundant notification is raised.
            If m_IsScannedDocumentListButtonEnabled = value Then Exit Property
            m_IsScannedDocumentListButtonEnabled = value
            RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
        End Set
    End Property

#End Region

    Private Sub OnChildPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' Sets the flag only once; further edits leave it True.
        If Not Me.PageIsDirty Then Me.PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Runs Validate first and does nothing unless a vendor is selected. The same item instance
    ''' moves between lists, so its dirty-tracking handler stays attached.
    ''' </summary>
    Public Sub OnAddAttendee(ByVal sender As Object)

        Validate()

        If Me.IsValid AndAlso (Me.AttendeeVendor IsNot Nothing) Then
            Dim NewAttendee As AttendanceConfirmationItem = Me.AttendeeVendor
            ' Clearing the selection raises AttendeeVendor, so the picker empties before the lists
            ' change.
            Me.AttendeeVendor = Nothing

            AvailableVendors.Remove(NewAttendee)
            VendorAttendees.Add(NewAttendee)

            ' Rebuilds the attendees ordered by Name and assigns them through the property. For
            ' example, [Baker, Cole] plus Adams becomes [Adams, Baker, Cole].
            VendorAttendees = VendorAttendees.OrderBy(Function(m) m.Name).ToObservableCollection

            m_VendorsAvailable = AvailableVendors.Count > 0

            ' All three names are raised together; VendorsAvailable needs this because its setter
            ' does not notify.
            RaisePropertyChanged("AvailableVendors", "VendorAttendees", "VendorsAvailable")

            If Not Me.PageIsDirty Then Me.PageIsDirty = True

        End If

    End Sub


    Protected Overrides Sub OnClosePopup(Optional ByVal value As Object = Nothing)

        ' Attendees are handed back only when at least one exists. With none, the base close
        ' receives the original value.
        If (VendorAttendees IsNot Nothing) AndAlso (VendorAttendees.Count > 0) Then

            Dim ModifiedAttendees As New List(Of VendorTrainingEventHistory)
            ' Each item passes through the widening CType operator, which yields a new
            ' VendorTrainingEventHistory. Vendors with no prior history keep ID 0.
            VendorAttendees.ToList.ForEach(Sub(m) ModifiedAttendees.Add(m))
            MyBase.OnClosePopup(ModifiedAttendees)

        Else

            MyBase.OnClosePopup(value)

        End If

    End Sub

    ''' <summary>
    ''' Re-fetches the event's scanned documents into StaffEventCopy before opening either dialog.
    ''' Only the scanner is given a completion callback, so only scanning leads to a save.
    ''' </summary>
    Private Function OpenScanDialog(ByVal IsScan As Boolean) As Boolean
        StaffEventCopy = m_StaffEvent.GetTrainingEventScannedDocuments(m_StaffEvent.ID)

        If IsScan Then
            m_ScanningDialogsVM.OpenScannerDialog(StaffEventCopy.ScannedDocuments, AddressOf OnScanDocumentComplete, Nothing)
        Else
            m_ScanningDialogsVM.OpenScannedDocumentsListDialog(StaffEventCopy.ScannedDocuments, Nothing, Nothing)
        End If
    End Function

    Private Sub ViewClassRoster(ByVal value As Object)
        OpenScanDialog(False)
    End Sub
    Private Sub ScanClassRoster(ByVal value As Object)
        OpenScanDialog(True)
    End Sub
    Private Sub OnScanDocumentComplete()
        ' Saves the copy's document list under the copy's ID, then raises ScannedDocumentSaved.
        Services.FileService.Current.SaveScannedDocumentList(StaffEventCopy.ID, StaffEventCopy.ScannedDocuments)
        RaiseEvent ScannedDocumentSaved()
        ' Recomputes button enablement from the copy's current document count and the access
        ' check, then raises the change explicitly because the field is written directly.
        m_IsScannedDocumentListButtonEnabled = StaffEventCopy.ScannedDocuments.Count > 0 AndAlso SecurityManager.HasUpdateAccess(SecurableModule.PC_SCANNED_DOCUMENTS, True)
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

    ''' <summary>
    ''' Clears earlier errors and checks one rule, that a vendor is selected. Summary visibility
    ''' follows IsValid. AttendeeVendor is re-raised on failure so its binding re-reads the new
    ''' error.
    ''' </summary>
    Public Sub Validate()

        ClearAllValidationErrors()

        If Me.AttendeeVendor Is Nothing Then

            AddValidationError("AttendeeVendor", "Choose a vendor.", MessageType.Erratum)

        End If

        If Me.IsValid Then
            Me.IsValidationErrorSummaryVisible = False
        Else
            Me.IsValidationErrorSummaryVisible = True
            RaisePropertyChanged("AttendeeVendor")
        End If

    End Sub

    Private Sub OnOk(ByVal e As MessageBoxButtonPressedEventArgs)


    End Sub

End Class


''' <summary>
''' One row per vendor: IDs and Name are fixed at construction, while Attended and Registered are
''' editable and raise change notifications.
''' </summary>
Public Class AttendanceConfirmationItem
    Inherits ViewModelBase

#Region "Properties"

    Private m_ID As Integer
    Public ReadOnly Property ID() As Integer
        Get
            Return m_ID
        End Get
    End Property

    Private m_VendorID As Integer
    Public ReadOnly Property VendorID() As Integer
        Get
            Return m_VendorID
        End Get
    End Property

    Private m_EventID As Integer
    Public ReadOnly Property EventID() As Integer
        Get
            Return m_EventID
        End Get
    End Property

    Private m_Name As String
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Private m_Attended As Boolean
    Public Property Attended() As Boolean
        Get
            Return m_Attended
        End Get
        Set(ByVal value As Boolean)
            m_Attended = value
            RaisePropertyChanged("Attended")
        End Set
    End Property

    Private m_Registered As Boolean
    Public Property Registered() As Boolean
        Get
            Return m_Registered
        End Get
        Set(ByVal value As Boolean)
            m_Registered = value
            RaisePropertyChanged("Registered")
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Used for a vendor with no history on the event. ID 0 and both flags start False, and the
    ''' event ID comes from the caller.
    ''' </summary>
    Public Sub New(ByVal Vendor As VendorSearchResult, ByVal StaffEventID As Integer)

        m_ID = 0
        m_VendorID = Vendor.ID
        m_EventID = StaffEventID
        m_Name = Vendor.Name
        m_Attended = False
        m_Registered = False

    End Sub

    ''' <summary>
    ''' Used when a history exists. ID, VendorID, event ID and both flags come from the history;
    ''' only Name comes from the search result.
    ''' </summary>
    Public Sub New(ByVal Vendor As VendorSearchResult, ByVal Attended As VendorTrainingEventHistory)

        m_ID = Attended.ID
        m_VendorID = Attended.VendorID
        m_EventID = Attended.StaffEventID
        m_Name = Vendor.Name
        m_Attended = Attended.Attended
        m_Registered = Attended.Registered

    End Sub

    ''' <summary>
    ''' Builds a new history from the item's IDs and flags; Name is not carried over. OnClosePopup
    ''' relies on this implicit conversion.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal Item As AttendanceConfirmationItem) As VendorTrainingEventHistory

        Dim Attended As New VendorTrainingEventHistory

        Attended.ID = Item.ID
        Attended.VendorID = Item.VendorID
        Attended.StaffEventID = Item.EventID
        Attended.Attended = Item.Attended
        Attended.Registered = Item.Registered

        Return Attended

    End Operator

#End Region

End Class
