' Edits one case investigation: its reason, civil rights flag, assigned investigators and comment
' thread, and returns to the owning case file screen. The constructors fill backing fields from
' the configured reason list and the model, then split users holding the investigator permission
' between the available and selected collections. The save command validates, saves the
' investigation, rebuilds its investigator rows under the returned ID, posts a status message and
' publishes a navigation event to the case file view. Cancel publishes the same navigation without
' saving. Only the editable values mark PageIsDirty.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Message

Public Class CaseInvestigation
    Inherits ViewModelBase
#Region "Backing Variables"
	''' <summary>
	''' Set only by the model constructor and Nothing for a new investigation; ThreadedCommentsVM
	''' checks this before reading a comment thread ID.
	''' </summary>
	Private m_CaseInvestigation As Model.CaseInvestigation
    ''' <summary>
    ''' Filled by whichever LoadInvestigators overload a constructor calls; each entry is then added
    ''' to exactly one of Investigators or SelectedInvestigators.
    ''' </summary>
    Private m_CaseInvestigators As New List(Of CaseInvestigatorHelperClass)
	Private m_IsFileOpen As Boolean
    Private m_ID As Integer
    Private m_CaseFileID As Integer
    Private m_CaseFileNumber As String
    Private m_OpenDate As Date
    Private m_ClosedDate As Date
    Private m_Subject As String
    Private m_SubjectType As String
    Private m_CivilRightsIndicator As Boolean
    Private m_CaseInvestigationReasons As IList(Of Lookup.CaseInvestigationReason)
    Private m_CaseInvestigationReason As Lookup.CaseInvestigationReason
    ''' <summary>
    ''' Both collections hold CaseInvestigatorHelperClass instances typed as Object; OnSave converts
    ''' each selected item back to read its ID.
    ''' </summary>
    Private m_Investigators As New ObjectModel.ObservableCollection(Of Object)
    Private m_SelectedInvestigators As New ObjectModel.ObservableCollection(Of Object)
    Private m_ThreadedCommentsVM As ThreadedComments
#End Region

#Region "Public Properties"

	Public Property AuditDetailsVM As AuditDetails
	Public Property IsFileOpen() As Boolean
		Get
			Return m_IsFileOpen
		End Get
		Set(ByVal Value As Boolean)
			m_IsFileOpen = Value
			RaisePropertyChanged("IsFileOpen")
		End Set
	End Property
	Public Property ID() As Integer
		Get
			Return m_ID
		End Get
		Set(ByVal Value As Integer)
			m_ID = Value
			RaisePropertyChanged("ID")
		End Set
	End Property
    Public Property CaseFileID() As Integer
        Get
            Return m_CaseFileID
        End Get
        Set(ByVal Value As Integer)
            m_CaseFileID = Value
            RaisePropertyChanged("CaseFileID")
        End Set
    End Property
    Public Property CaseFileNumber() As String
        Get
            Return m_CaseFileNumber
        End Get
        Set(ByVal Value As String)
            m_CaseFileNumber = Value
            RaisePropertyChanged("CaseFileNumber")
        End Set
    End Property
    Public Property OpenDate() As Date
        Get
            Return m_OpenDate
        End Get
        Set(ByVal Value As Date)
            m_OpenDate = Value
            RaisePropertyChanged("OpenDate")
        End Set
    End Property
    Public Property ClosedDate() As Date
        Get
            Return m_ClosedDate
        End Get
        Set(ByVal Value As Date)
            m_ClosedDate = Value
            RaisePropertyChanged("ClosedDate")
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
            RaisePropertyChanged("Subject")
        End Set
    End Property
    Public Property SubjectType() As String
        Get
            Return m_SubjectType
        End Get
        Set(ByVal Value As String)
            m_SubjectType = Value
            RaisePropertyChanged("SubjectType")
        End Set
    End Property
    Public Property CivilRightsIndicator() As Boolean
        Get
            Return m_CivilRightsIndicator
        End Get
        Set(ByVal value As Boolean)
            m_CivilRightsIndicator = value
            ' Only this setter, CaseInvestigationReason and SelectedInvestigators set PageIsDirty;
            ' the constructors write backing fields directly, so loading a record leaves the page
            ' clean.
            PageIsDirty = True
            RaisePropertyChanged("CivilRightsIndicator")
        End Set
    End Property

    Public Property CaseInvestigationReasons As IList(Of Lookup.CaseInvestigationReason)
        Get
            Return m_CaseInvestigationReasons
        End Get
        Set(value As IList(Of Lookup.CaseInvestigationReason))
            ' Raises no change notification, so replacing the list does not refresh a bound view.
            m_CaseInvestigationReasons = value
        End Set
    End Property

    Public Property CaseInvestigationReason As Lookup.CaseInvestigationReason
        Get
            Return m_CaseInvestigationReason
        End Get
        Set(value As Lookup.CaseInvestigationReason)
            m_CaseInvestigationReason = value
            PageIsDirty = True
            RaisePropertyChanged("CaseInvestigationReason")
        End Set
    End Property

    Public Property Investigators As ObjectModel.ObservableCollection(Of Object)
        Get
            Return m_Investigators
        End Get
        Set(value As ObjectModel.ObservableCollection(Of Object))
            m_Investigators = value
            RaisePropertyChanged("Investigators")
        End Set
    End Property

    Public Property SelectedInvestigators As ObjectModel.ObservableCollection(Of Object)
        Get
            Return m_SelectedInvestigators
        End Get
        Set(value As ObjectModel.ObservableCollection(Of Object))
            m_SelectedInvestigators = value
            PageIsDirty = True
            RaisePropertyChanged("SelectedInvestigators")
        End Set
    End Property

    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Built lazily on first read and then reused, so the comment thread is chosen once
            ' from whatever model was present at that moment.
            If m_ThreadedCommentsVM Is Nothing Then
                If m_CaseInvestigation Is Nothing Then
                    m_ThreadedCommentsVM = New ThreadedComments()
                Else
                    If m_CaseInvestigation.CommentThreadID.HasValue Then
                        ' An existing investigation with a thread gets a view model wrapping that
                        ' thread ID; with no model or no thread ID, an empty ThreadedComments is
                        ' created instead.
                        m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread() With {.ID = m_CaseInvestigation.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments()
                    End If
                End If
            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property
#End Region

#Region "Constructors"

	Public Sub New()

        ' A new investigation starts with no reason selected, so Validate fails until one is
        ' picked; AuditDetailsVM is left Nothing here.
        m_CaseInvestigationReasons = ConfigurationVM.CaseInvestigationReasons
		LoadInvestigators()

	End Sub

	Public Sub New(ByVal _CaseInvestigation As Model.CaseInvestigation)

        m_CaseInvestigation = _CaseInvestigation

        m_CaseInvestigationReasons = ConfigurationVM.CaseInvestigationReasons

        ' Single throws unless exactly one configured reason has the model's reason ID, so a
        ' missing or duplicated lookup entry stops construction.
        m_CaseInvestigationReason = (From _Item In ConfigurationVM.CaseInvestigationReasons
                                  Where _Item.ID = _CaseInvestigation.ctCaseInvestigationReasonID).Single

        m_CivilRightsIndicator = _CaseInvestigation.CivilRightsIndicator

        m_ID = _CaseInvestigation.ID

        'Check if Case Investigators list is Empty or Not.
        Dim lCaseInvestigators As List(Of Model.CaseInvestigator) =
            Model.CaseInvestigation.GetInvestigators(_CaseInvestigation.ID)
        ' With no saved records both branches give the same result, every permitted user ending up
        ' available; the branch only decides whether existing assignments are matched.
        If lCaseInvestigators.Count > 0 Then
            LoadInvestigators(lCaseInvestigators)
        Else
            LoadInvestigators()
        End If
        InitializeAuditDetails()

    End Sub

#End Region

#Region "Commanding"

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read; it can execute only while the current
            ' user has update access to the CaseFile security module.
            Return New RelayCommand(AddressOf OnSave,
                                                   Function() SecurityManager.HasUpdateAccess(CInt(Model.SecurityModule.CaseFile), True))
        End Get
    End Property

	Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnCancel)
		End Get
	End Property

    Public ReadOnly Property ItemCommand As System.Windows.Input.ICommand
        Get
            ' Only marks the page dirty, under the same update-access check as save.
            Return New RelayCommand(AddressOf OnSliderAction,
                                                          Function() SecurityManager.HasUpdateAccess(CInt(Model.SecurityModule.CaseFile), True))
        End Get
    End Property
#End Region

#Region "Methods"
	Private Sub InitializeAuditDetails()
		Me.AuditDetailsVM = New AuditDetails()
		' Reads m_CaseInvestigation, so this must run only after the model constructor has set it.
		Me.AuditDetailsVM.CreatedDate = Me.m_CaseInvestigation.CreatedDate
		Me.AuditDetailsVM.CreatedByUser = Me.m_CaseInvestigation.CreatedBy
		Me.AuditDetailsVM.LastModifiedDate = Me.m_CaseInvestigation.LastModifiedDate
		Me.AuditDetailsVM.LastModifiedByUser = Me.m_CaseInvestigation.LastModifiedBy
	End Sub

    Private Sub OnSliderAction(obj As Object)
        PageIsDirty = True
    End Sub
'LoadInvestigators for existing Case Investigation
    Public Sub LoadInvestigators(_investigators As List(Of Model.CaseInvestigator))

        'Load Case investigators from User Permission.
        Dim lCaseInvestigators = Model.Investigation.GetAppUsersAppPermission(Model.SecurityModule.CaseInvestigator)
        For Each _investigator In lCaseInvestigators
            ' Users without a Person record are skipped and appear in neither list, nor are any of
            ' their saved assignments shown.
            If _investigator.Person IsNot Nothing Then
                Dim newCaseInvestigator As New CaseInvestigatorHelperClass
                newCaseInvestigator.ID = _investigator.ID
                newCaseInvestigator.Name = _investigator.Person.FullName
                m_CaseInvestigators.Add(newCaseInvestigator)
            End If
        Next

        'Check if Investigators are existing, then add into Selected Investigators collection. Otherwise add into Investigators Observable collection.
        For Each _caseInv As CaseInvestigatorHelperClass In m_CaseInvestigators
            ' A user is selected when any saved record has a matching AppUserID. Example:
            ' permitted users 3, 5 and 7 with one record for 5 put 5 in SelectedInvestigators and
            ' 3 and 7 in Investigators; a record for a user lacking the permission matches nothing
            ' and is dropped from view.
            Dim GetCount = (From _i In _investigators
                        Where _i.AppUserID = _caseInv.ID).Count
            If GetCount > 0 Then
                SelectedInvestigators.Add(_caseInv)
            Else
                Investigators.Add(_caseInv)
            End If
        Next
    End Sub
		
	'LoadInvestigators for new Case Investigation
    Public Sub LoadInvestigators()

        ' Same permission query and Person filter as the other overload, but every user goes to
        ' the available list.
        Dim lInvestigators = Model.Investigation.GetAppUsersAppPermission(Model.SecurityModule.CaseInvestigator)

        For Each _investigator In lInvestigators
            If _investigator.Person IsNot Nothing Then
                Dim newCaseInvestigator As New CaseInvestigatorHelperClass
                newCaseInvestigator.ID = _investigator.ID
                newCaseInvestigator.Name = _investigator.Person.FullName
                m_CaseInvestigators.Add(newCaseInvestigator)
            End If
        Next

        'Add Case investigators into Investigators List view.
        For Each _caseInv As CaseInvestigatorHelperClass In m_CaseInvestigators
            Investigators.Add(_caseInv)
        Next
    End Sub

    Private Sub OnSave(NavigateTo As Object)
		' Errors are cleared first, so Validate judges only this attempt.
		ClearAllValidationErrors()

		If Validate() Then

			Dim SaveCaseInvestigation As New Model.CaseInvestigation()
            SaveCaseInvestigation.ID = ID
			SaveCaseInvestigation.CaseFileID = Me.CaseFileID
            SaveCaseInvestigation.ctCaseInvestigationReasonID = CaseInvestigationReason.ID
			SaveCaseInvestigation.CivilRightsIndicator = CivilRightsIndicator

			' The thread ID is copied only when SaveCommentThread reports success; otherwise
			' CommentThreadID keeps the new model's default.
			Dim ThreadedCommentsSaved As Boolean = Me.m_ThreadedCommentsVM.SaveCommentThread(False)
			If ThreadedCommentsSaved = True Then
				SaveCaseInvestigation.CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
			End If

			' Save returns the record's ID, a new one on insert; the investigator rows below are
			' keyed by it, so they must be written after this call.
			SaveCaseInvestigation.ID = Model.CaseInvestigation.Save(SaveCaseInvestigation)


			'Delete all the Case Investigator Records
			Model.CaseInvestigator.DeleteCaseInvestigators(SaveCaseInvestigation.ID)

			'Save CaseInvestigators
			For Each _selectedInvestigator In SelectedInvestigators
                ' Assignments are replaced, not merged: all rows for the investigation were
                ' deleted above and one is inserted per selected item, so deselected users vanish
                ' and an empty selection leaves none.
                Dim _CasenInvestigator As CaseInvestigatorHelperClass = _selectedInvestigator
				Dim newCaseInvestigatorSelected As New Model.CaseInvestigator
                newCaseInvestigatorSelected.AppUserID = _CasenInvestigator.ID
                newCaseInvestigatorSelected.CaseInvestigationID = SaveCaseInvestigation.ID
				Model.CaseInvestigator.Save(newCaseInvestigatorSelected)
			Next

            PageIsDirty = False 'Reset PageIsDirty Flag before we navigate off the page to avoid OnNavigatingAwayFrom event

            ' ID is never updated by the save, so it still holds the value loaded at construction;
            ' 0 means this save created the record.
            If ID = 0 Then
                PostStatusMessage(StringTable.CaseFile.CaseInvestigation.InformationalMessages.CaseInvestigationCreatedSuccess)
            Else
                PostStatusMessage(StringTable.CaseFile.CaseInvestigation.InformationalMessages.CaseInvestigationUpdatedSuccess)
            End If

			'Go back to Case File
			Dim _CaseFile As Model.CaseFile = Model.CaseFile.GetCaseFile(Me.CaseFileID)
			' The case file is reloaded from the model so the returning screen reflects the data
			' just saved.
			Dim CaseVM As New CaseFile(_CaseFile)

			Dim _messagePayload As New NavMgrNavigationPayload()

			_messagePayload.View = "CaseFile"
			_messagePayload.ViewModel = CaseVM

			' The navigation manager receives the view name and view model through this event
			' rather than a direct call.
			EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(_messagePayload)

		Else
			' On failure nothing is saved and the page stays open with the error summary shown.
			Me.IsValidationErrorSummaryVisible = True
		End If

	End Sub

	''' <summary>
	''' Discards edits: no save and no permission check, then the same navigation to a freshly
	''' loaded case file as after a save.
	''' </summary>
	Private Sub OnCancel(NavigateTo As Object)

		Dim _CaseFile As Model.CaseFile = Model.CaseFile.GetCaseFile(Me.CaseFileID)
		Dim CaseVM As New CaseFile(_CaseFile)

		Dim _messagePayload As New NavMgrNavigationPayload()

		_messagePayload.View = "CaseFile"
		_messagePayload.ViewModel = CaseVM

		EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(_messagePayload)


	End Sub

    Private Function Validate() As Boolean

		' A selected reason is the only rule checked here.
		If Me.CaseInvestigationReason Is Nothing Then
			Me.AddValidationError("CaseInvestigation", StringTable.CaseFile.ValidationErrorMessages.InvestigationReason, MessageType.Erratum)
		End If

		' Returns True only when no validation errors are recorded.
		If Me.ValidationErrors.Count = 0 Then
			Return True
		Else
			Return False
		End If

	End Function

#End Region

End Class

''' <summary>
''' A selectable investigator entry shown in the available and selected lists.
''' </summary>
Public Class CaseInvestigatorHelperClass

    Public Property Name() As String

    ''' <summary>
    ''' Lists holding these items as Object display them through ToString, so Name is the visible
    ''' text; a Nothing Name shows as empty.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Property Code() As String

    ''' <summary>
    ''' Holds the application user ID, matched against CaseInvestigator.AppUserID when loading and
    ''' written back as AppUserID on save.
    ''' </summary>
    Public Property ID() As Integer

End Class
