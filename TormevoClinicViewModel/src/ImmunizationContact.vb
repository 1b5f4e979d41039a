' Records an immunization contact for the individual on an application and shows that individual's
' immunization history in a popup. ImmunizationContact takes the contact from the application or
' creates a new one, keeps the selected status and the model's status in step, and raises the
' page's dirty flag whenever data changes. Save validates the page, then saves the comment thread,
' the scanned files and the contact, in that order, and decides where to navigate next. The
' immunization check either fills an ImmunizationHistoryVM from the returned history or turns a
' one-letter reply into a status. ImmunizationHistoryVM sorts the returned items and wraps each
' one in an ImmunizationHistoryItemVM, which formats its fields for display.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports System.Windows.Input

''' <summary>
''' Every member reads m_ImmunizationContact. It is only filled when the constructor receives an
''' application that is not Nothing.
''' </summary>
Public Class ImmunizationContact
    Inherits ViewModelBase
    Implements ISavable

#Region "Private Members"

    Dim m_Application As Tormevo.Model.Application
    Dim m_Individual As Tormevo.Model.Individual
    Private m_ImmunizationContact As Model.ImmunizationContact
    Private m_ImmunizationStatusSelected As Lookup.ImmunizationStatus
    ''' <summary>
    ''' Created once and used by both the scan dialog and the document list dialog. Its PageIsDirty
    ''' is read after either dialog saves.
    ''' </summary>
    Private m_ScanningDialogsVM As ScanningDialogsControlVM = New ScanningDialogsControlVM
    Private m_IsVisibleForAL As Boolean
    Private m_ImmunizationHistoryVM As ImmunizationHistoryVM

#End Region

#Region "Public Properties"

    Public Property ImmunizationStatusSelected() As Lookup.ImmunizationStatus
        Get
            Return m_ImmunizationStatusSelected
        End Get
        Set(ByVal value As Lookup.ImmunizationStatus)
            ' Validation runs first, then the model is updated, then the page is marked dirty.
            ' Selecting a status during Initialize also marks the page dirty, so the constructor
            ' must clear the flag afterwards.
            m_ImmunizationStatusSelected = value
            If m_ImmunizationStatusSelected IsNot Nothing Then
                ClearValidationErrors("ImmunizationStatusSelected")
                IsValidationErrorSummaryVisible = False
            Else
                Validate()
            End If
            ' Clearing the selection also clears the model's status. Validate has already recorded
            ' the error for it by this point.
            m_ImmunizationContact.ImmunizationStatus = If(m_ImmunizationStatusSelected Is Nothing, Nothing, m_ImmunizationStatusSelected.ImmunizationStatusModel)
            PageIsDirty = True
            RaisePropertyChanged("ImmunizationStatusSelected")
        End Set
    End Property
    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    Public ReadOnly Property IsScannedDocumentListButtonEnabled As Boolean
        Get
            ' Adding a document does not raise this property by itself. Both dialog callbacks
            ' raise it after a save so the button can update.
            Return If(m_ImmunizationContact.ScannedDocuments.Count > 0, True, False)
        End Get
    End Property

    Public Property ImmunizationHistoryVM As ImmunizationHistoryVM
        Get
            Return m_ImmunizationHistoryVM
        End Get
        Set(value As ImmunizationHistoryVM)
            m_ImmunizationHistoryVM = value
            RaisePropertyChanged("ImmunizationHistoryVM")
        End Set
    End Property

    Public Property IsVisibleForAL() As Boolean
        Get
            Return m_IsVisibleForAL
        End Get

        Set(ByVal value As Boolean)
            m_IsVisibleForAL = value
            RaisePropertyChanged("IsVisibleForAL")
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        ' Uses the navigation manager's current application. If that application is Nothing, the
        ' instance is left uninitialized.
        Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication)
    End Sub

    Public Sub New(ByVal Application As Tormevo.Model.Application)
        If Application IsNot Nothing Then
            m_Application = Application
            m_Individual = Application.Individual
            ' PageIsDirty keeps its previous value when Application is Nothing, because the reset
            ' below is inside the If.
            Initialize()
            ' Set the initial page state (and notify) that the page is not dirty.
            ' * This must be done after all loading occurs because any time data changes (even when setting the initial value) the PageIsDirty value is set to true.
            PageIsDirty = False
        End If
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Loads the existing contact and selects the status whose ID matches it. Otherwise it creates
    ''' a new contact for the individual and selects Refer by default. Both paths then stamp the
    ''' logged-in user and today's date, so simply opening an existing contact overwrites those two
    ''' values.
    ''' </summary>
    Private Sub Initialize()
        If m_Application.ImmunizationContact IsNot Nothing Then
            m_ImmunizationContact = m_Application.ImmunizationContact
            ' If no status has a matching ID, this yields Nothing. The setter then runs Validate,
            ' and the required-status error appears straight away.
            ImmunizationStatusSelected = ConfigurationVM.ImmunizationStatuses.Where(Function(_Item) _Item.ID = m_ImmunizationContact.ctImmunizationStatusID).FirstOrDefault
        Else
            m_ImmunizationContact = New Model.ImmunizationContact
            m_ImmunizationContact.Individual = m_Application.Individual
            ImmunizationStatusSelected = ConfigurationVM.ImmunizationStatuses.FirstOrDefault(Function(_Item) _Item.ID = Model.ImmunizationContact.ImmunizationStatusEnum.Refer)
        End If
        m_ImmunizationContact.ContactStaffAppUser = AppUser.LoggedInUser
        m_ImmunizationContact.ContactDate = TormevoDate.Today 'This change is to auto populate the contact date.
        ' The same flag also picks which path OnCheckImmunization takes.
        IsVisibleForAL = SystemConfiguration.Current.ImmunizationIntegrated
    End Sub

#End Region

#Region "Commands"
    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            ' Each read creates a new RelayCommand, so a bound control gets a fresh instance every
            ' time it reads the property.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property ScanCommand As ICommand
        Get
            ' Scanning is only allowed while the page is not read-only.
            Return New RelayCommand(AddressOf OnScan, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property ScannedDocumentListCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnScannedDocumentList)
        End Get
    End Property
    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Navigation happens only when the save succeeds and the caller passed a target. Save has
        ' already validated that a status is selected, so the Name read below has a status to read
        ' from.
        If Save() AndAlso NavigateTo IsNot Nothing Then
            ' The comparison ignores case, so a status named "ALLOW" still counts as Allow. Any
            ' other status replaces the caller's target with "ReferralContact", whatever was
            ' passed in. Allow simply navigates back.
            If Not (m_ImmunizationContact.ImmunizationStatus.Name.ToLower = Model.ImmunizationContact.ImmunizationStatusEnum.Allow.StringValue.ToLower) Then
                NavigateTo = "ReferralContact"
                EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(NavigateTo.ToString)
            Else
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
            End If
        End If
    End Sub

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property CheckImmunizationCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCheckImmunization)
        End Get
    End Property

    Private Sub OnCheckImmunization(NavigateTo As Object)
        ' In integrated mode the popup opens only when no error text comes back and at least one
        ' item is returned. In every other case a message box shows ErrorMessage, and that text is
        ' empty when the list is simply empty.
        If SystemConfiguration.Current.ImmunizationIntegrated Then
            Dim ErrorMessage As String = String.Empty
            Dim ImmunizationHistoryList As List(Of ImmunizationHistoryItem) = ImmunizationHistoryItem.GetImmunizationHistory(m_Individual, AppUser.LoggedInUser.UserName, Model.Clinic.Current.ID, ErrorMessage)
            If (String.IsNullOrEmpty(ErrorMessage)) AndAlso ImmunizationHistoryList IsNot Nothing AndAlso ImmunizationHistoryList.Count > 0 Then
                m_ImmunizationHistoryVM = New ImmunizationHistoryVM(ImmunizationHistoryList)
                Dim mShowMessageBox As MessageBoxVM = New MessageBoxVM
                ' The page and the history popup share one MessageBoxVM instance.
                MessageBoxVM = mShowMessageBox
                m_ImmunizationHistoryVM.MessageBoxVM = mShowMessageBox
                m_ImmunizationHistoryVM.ShowPopup = True

                ' The field was assigned directly above, bypassing the property setter, so the
                ' change notification is raised by hand.
                RaisePropertyChanged("ImmunizationHistoryVM")
            Else
                ShowMessageBox(ErrorMessage, "No Immunization Records Returned", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            End If
            ' Returning here skips the status lookup that the non-integrated path does below.
            Return
        End If

        ' Item1 carries the reply code and Item2 carries the error text. A null Item1 shows Item2
        ' in a message box and leaves the status unchanged.
        Dim WebResponse As Tuple(Of String, String) = m_ImmunizationContact.CheckImmunizationStatus(m_Individual, AppUser.LoggedInUser.UserName, Model.Clinic.Current.ID)
        If WebResponse.Item1 IsNot Nothing Then
            ' The code is upper-cased first, so "y" counts as "Y". "Y" maps to Allow, "N" maps to
            ' Defer, and any other non-null code, even an empty one, maps to Refer. Each branch
            ' goes through the setter, so validation runs and the page becomes dirty.
            Select Case WebResponse.Item1.ToUpper
                Case "Y"
                    ImmunizationStatusSelected = ConfigurationVM.ImmunizationStatuses.FirstOrDefault(Function(_Item) _Item.Name.ToLower = Model.ImmunizationContact.ImmunizationStatusEnum.Allow.StringValue.ToLower)
                Case "N"
                    ImmunizationStatusSelected = ConfigurationVM.ImmunizationStatuses.FirstOrDefault(Function(_Item) _Item.Name.ToLower = Model.ImmunizationContact.ImmunizationStatusEnum.Defer.StringValue.ToLower)
                Case Else
                    ImmunizationStatusSelected = ConfigurationVM.ImmunizationStatuses.FirstOrDefault(Function(_Item) _Item.Name.ToLower = Model.ImmunizationContact.ImmunizationStatusEnum.Refer.StringValue.ToLower)
            End Select
        Else
            ShowMessageBox(WebResponse.Item2, "Error in Response?", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
        End If
    End Sub

    Private Sub OnCancel(NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    Private Sub OnScan(ByVal param As Object)
        ' Hands the contact's scanned documents to the dialog and registers a callback that runs
        ' when the dialog's save is pressed.
        m_ScanningDialogsVM.OpenScannerDialog(m_ImmunizationContact.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)
    End Sub

    Private Sub OnScannerSaveButtonPressed()
        ' This adds to the flag rather than replacing it. The page becomes dirty when the
        ' dialog reports changes, and earlier edits stay flagged.
        PageIsDirty = PageIsDirty OrElse ScanningDialogsVM.PageIsDirty
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

    Private Sub OnScannedDocumentList(ByVal param As Object)
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_ImmunizationContact.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)

    End Sub

    Private Sub OnScannedDocumentListSaveButtonPressed()
        ' Works like the scanner callback: the dialog can set the dirty flag but never clears it.
        PageIsDirty = PageIsDirty OrElse ScanningDialogsVM.PageIsDirty
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub
    Public Overrides Sub Unload()
        ' Isolated storage files and the in-memory scanned documents are cleared on unload,
        ' whether or not the page was saved.
        FileService.Current.ClearIsolatedStorageFiles()

        If m_ImmunizationContact.ScannedDocuments IsNot Nothing AndAlso m_ImmunizationContact.ScannedDocuments.Count > 0 Then
            m_ImmunizationContact.ScannedDocuments.Clear()
        End If
        MyBase.Unload()
    End Sub
#End Region

#Region "ISavable Implementation"

    Public Function Validate() As Boolean Implements ISavable.Validate
        ' Only the missing-status rule is checked here. IsValid comes from the base class, so any
        ' other errors recorded there also decide the result and the error summary.
        If m_ImmunizationStatusSelected Is Nothing Then
            AddValidationError("ImmunizationStatusSelected", StringTable.ImmunizationContact.ValidationErrorMessages.StatusRequired, MessageType.Erratum)
        End If
        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    Public Function Save() As Boolean Implements ISavable.Save
        If Validate() Then
            ' The comment thread is saved first so that its ID is stored on the contact before the
            ' contact itself is saved. If the thread save fails, the old ID is kept and the rest
            ' of the save still goes ahead.
            If ThreadedCommentsVM.PageIsDirty Then
                If ThreadedCommentsVM.SaveCommentThread(False) Then
                    m_ImmunizationContact.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                End If
            End If

            ' Scanned files are saved before the contact record.
            FileService.Current.SaveFiles(Of ContactScannedDocument)(m_ImmunizationContact.ScannedDocuments)
            m_ImmunizationContact.AddOrUpdateImmunizationContact(m_Application.ID)
            m_Application.AddOrUpdateImmunizationContact(m_ImmunizationContact)
            PageIsDirty = False
            PostStatusMessage(String.Format(StringTable.ImmunizationContact.PostStatusMessages.ImmunizationSave, m_Individual.FullName))
            'Update the current individual name on the tab for first name changes
            EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(m_Individual)
        End If
        ' After a valid save PageIsDirty is False, so this returns True. A failed validation
        ' returns False and leaves the dirty flag unchanged.
        Return IsValid AndAlso Not PageIsDirty
    End Function

#End Region
    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Created lazily on first read, reusing the contact's thread ID if one exists. The three
    ''' handlers are attached only once, at creation.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If m_ImmunizationContact.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_ImmunizationContact.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If

                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        ' Comment changes can only set the page dirty. They never reset it to clean.
        If m_ThreadedCommentsVM IsNot Nothing AndAlso m_ThreadedCommentsVM.PageIsDirty Then
            PageIsDirty = m_ThreadedCommentsVM.PageIsDirty
        End If
    End Sub
End Class

Public Class ImmunizationHistoryVM
    Inherits ViewModelBase
    ''' <summary>
    ''' Bound to the popup's visibility; OnCheckImmunization opens the popup and the OK command
    ''' closes it.
    ''' </summary>
    Private m_ShowPopup As Boolean
    Private m_ImmunizationHistoryItems As List(Of ImmunizationHistoryItemVM)
    Private m_SelectedImmunizationHistoryItem As ImmunizationHistoryItemVM
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property ImmunizationHistoryItems As List(Of ImmunizationHistoryItemVM)
        Get
            Return m_ImmunizationHistoryItems
        End Get
        Set(value As List(Of ImmunizationHistoryItemVM))
            m_ImmunizationHistoryItems = value
            RaisePropertyChanged("ImmunizationHistoryItems")
        End Set
    End Property
    Public Property SelectedImmunizationHistoryItem() As ImmunizationHistoryItemVM
        Get
            Return m_SelectedImmunizationHistoryItem
        End Get
        Set(ByVal value As ImmunizationHistoryItemVM)
            m_SelectedImmunizationHistoryItem = value
            RaisePropertyChanged("SelectedImmunizationHistoryItem")
        End Set
    End Property
    Public Sub New(ByVal _HistoryList As List(Of ImmunizationHistoryItem))
        ' With a list that is Nothing or empty, ImmunizationHistoryItems stays Nothing.
        If _HistoryList IsNot Nothing AndAlso _HistoryList.Count > 0 Then
            ' Sorted by start time, latest first. An item that started later is listed above one
            ' that started earlier.
            m_ImmunizationHistoryItems = New List(Of ImmunizationHistoryItemVM)(
                From _C In _HistoryList
                Order By _C.StartDateAndTime Descending
                Select New ImmunizationHistoryItemVM(_C))
            RaisePropertyChanged("ImmunizationHistoryItems")
        End If
    End Sub
    Public ReadOnly Property OKCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property

    Private Sub OnOK(ByVal NavigateTo As Object)
        ShowPopup = False
    End Sub
End Class

Public Class ImmunizationHistoryItemVM
    Inherits ViewModelBase

    Private m_ImmunizationHistoryItemModel As ImmunizationHistoryItem
    Public ReadOnly Property ImmunizationHistoryItemModel As ImmunizationHistoryItem
        Get
            Return m_ImmunizationHistoryItemModel
        End Get
    End Property

    Public ReadOnly Property StartDate As String
        Get
            ' In this custom format the "/" is replaced by the current culture's date separator.
            Return m_ImmunizationHistoryItemModel.StartDateAndTime.ToString("MM/dd/yyyy")
        End Get
    End Property

    Public ReadOnly Property EndDate As String
        Get
            Return m_ImmunizationHistoryItemModel.EndDateAndTime.ToString("MM/dd/yyyy")
        End Get
    End Property

    Public ReadOnly Property CVXCode As String
        Get
            Return m_ImmunizationHistoryItemModel.CVXCode
        End Get
    End Property
    Public ReadOnly Property CPTCode As String
        Get
            Return m_ImmunizationHistoryItemModel.CPTCode
        End Get
    End Property

    Public ReadOnly Property Amount As String
        Get
            ' An amount of zero is shown as an empty string rather than "0".
            Return If(m_ImmunizationHistoryItemModel.Amount = 0, String.Empty, m_ImmunizationHistoryItemModel.Amount.ToString)
        End Get
    End Property

    Public ReadOnly Property Notes As String
        Get
            Return m_ImmunizationHistoryItemModel.Notes
        End Get
    End Property

    Public ReadOnly Property ProviderName As String
        Get
            Return m_ImmunizationHistoryItemModel.ProviderName
        End Get
    End Property
    Public ReadOnly Property ManufacturerName As String
        Get
            Return m_ImmunizationHistoryItemModel.ManufacturerName
        End Get
    End Property

    Public Sub New(ByVal ImmunizationHistoryModelObj As ImmunizationHistoryItem)
        m_ImmunizationHistoryItemModel = ImmunizationHistoryModelObj
    End Sub
End Class
