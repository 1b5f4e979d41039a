' Builds a state-level dashboard of today's family workflow counts for the logged-in user. The
' outer view model loads each local agency's workflow for the state and today's date, keeps only
' the agencies the user may view under the ViewFamilyWorkflowState permission, and wraps each one
' as a LocalAgencyActivity, which in turn wraps the visible clinics as ClinicSummary rows. Counts
' are summed from clinics up to agencies and from agencies up to the state. Expansion flows both
' ways: setting the state's IsExpanded pushes the value to every row, and each row reports its
' changes back through a shared event. Cancel removes the shared-event subscription made in the
' constructor.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class FamilyWorkflowState
	Inherits ViewModelBase

	Public Class LocalAgencyActivity
		Inherits ViewModelBase

#Region " Events "

		Protected Friend Delegate Sub ExpandedRowChangedEventHandler()
		''' <summary>
		''' Shared, so every row of every instance raises this same event. It carries no sender, so
		''' subscribers must re-read their own rows to learn what changed.
		''' </summary>
		Protected Friend Shared Event ExpandedRowChanged As ExpandedRowChangedEventHandler

#End Region

#Region " Properties "

#Region " Data Model Properties "

		''' <summary>
		''' Computed once, when the type is first used, from the user logged in at that moment, and
		''' reused by every row after that.
		''' </summary>
		Private Shared Property VisibleClinicIDs As IList(Of Integer) = AppUser.GetClinicIDsByAppUserAppPermissionCode(AppUser.LoggedInUser.ID, Model.AppPermissionCode.ViewFamilyWorkflowState)
		Private Property ModelObject As LocalAgencyFamilyWorkflow
		Private Property ClinicDetails As List(Of ClinicSummary) = New List(Of ClinicSummary)

#End Region

#Region " Other Properties "

		Public ReadOnly Property LocalAgencyID As Integer
			Get
				Return ModelObject.LocalAgencyID
			End Get
		End Property


		Public ReadOnly Property LocalAgencyName As String
			Get
				Return ModelObject.LocalAgencyName
			End Get
		End Property


		Public ReadOnly Property Appointments As Integer
			Get
				' Sums over the clinic summaries held by the model. DefaultIfEmpty turns an empty
				' list into a single 0, so the total is 0.
				Return ModelObject.ClinicSummaries.Select(Function(e) e.Appointments).DefaultIfEmpty().Sum()
			End Get
		End Property


		Public ReadOnly Property CheckedIn As Integer
			Get
				Return ModelObject.ClinicSummaries.Select(Function(e) e.CheckedIn).DefaultIfEmpty().Sum()
			End Get
		End Property


		Public ReadOnly Property InProgress As Integer
			Get
				Return ModelObject.ClinicSummaries.Select(Function(e) e.InProgress).DefaultIfEmpty().Sum()
			End Get
		End Property


		Public ReadOnly Property Completed As Integer
			Get
				Return ModelObject.ClinicSummaries.Select(Function(e) e.Completed).DefaultIfEmpty().Sum()
			End Get
		End Property


		Public ReadOnly Property ClinicSummaries As ReadOnlyCollection(Of ClinicSummary)
			Get
				' Wraps the row's own list in a new read-only view on each read, so bound controls
				' cannot add or remove clinics.
				Return New ReadOnlyCollection(Of ClinicSummary)(ClinicDetails)
			End Get
		End Property


		Private m_IsExpanded As Boolean = False
		Public Property IsExpanded As Boolean
			Get
				Return m_IsExpanded
			End Get
			Set(value As Boolean)
				m_IsExpanded = value
				RaisePropertyChanged("IsExpanded")
				' Raised after the field is written, so the parent already sees this row's new
				' value when it recomputes its own flag.
				RaiseEvent ExpandedRowChanged()
			End Set
		End Property

#End Region

#End Region

#Region " Constructors "

		Public Sub New(ByVal localAgencyFamilyWorkflow As LocalAgencyFamilyWorkflow)
			If (localAgencyFamilyWorkflow Is Nothing) Then
				Throw New ArgumentException("Null parameter passed to LocalAgencyActivity constructor.")
			End If

			ModelObject = localAgencyFamilyWorkflow

			' A missing list is replaced on the model itself with an empty one, so the totals and
			' the filter below never see Nothing.
			If (ModelObject.ClinicSummaries Is Nothing) Then
				ModelObject.ClinicSummaries = New List(Of ClinicAppointmentSummary)
			End If

			For Each Clinic As ClinicAppointmentSummary In ModelObject.ClinicSummaries.Where(Function(e) VisibleClinicIDs.Contains(e.ClinicID))
				ClinicDetails.Add(New ClinicSummary(Clinic))
			Next
		End Sub

#End Region

	End Class

	Public Class ClinicSummary

#Region " Properties "

#Region " Data Model Properties "

		Private Property ModelObject As ClinicAppointmentSummary

#End Region

#Region " Other Properties "

		Public ReadOnly Property ClinicID As Integer
			Get
				Return ModelObject.ClinicID
			End Get
		End Property


		Public ReadOnly Property ClinicName As String
			Get
				Return ModelObject.ClinicName
			End Get
		End Property


		Public ReadOnly Property Appointments As Integer
			Get
				Return ModelObject.Appointments
			End Get
		End Property


		Public ReadOnly Property CheckedIn As Integer
			Get
				Return ModelObject.CheckedIn
			End Get
		End Property


		Public ReadOnly Property InProgress As Integer
			Get
				Return ModelObject.InProgress
			End Get
		End Property


		Public ReadOnly Property Completed As Integer
			Get
				Return ModelObject.Completed
			End Get
		End Property

#End Region

#End Region

#Region " Constructors "

		Public Sub New(ByVal summary As ClinicAppointmentSummary)
			If (summary Is Nothing) Then
				Throw New ArgumentException("Null parameter passed to ClinicSummary constructor.")
			End If

			ModelObject = summary
		End Sub
#End Region

	End Class

#Region " Properties "

#Region " Data Model Properties "

	Private m_StateID As Integer = 0
	Private ReadOnly Property StateID As Integer
		Get
			' Zero means the ID has not been fetched yet. If the lookup itself returns 0, it is
			' asked again on every read.
			If (m_StateID = 0) Then
				m_StateID = AppUser.GetStateAgencyID
			End If

			Return m_StateID
		End Get
	End Property

	Private Property VisibleLocalAgencyIDs As Integer()

	Public Property IsStateVisible As Boolean

#End Region

#Region " Other Properties "

	Public ReadOnly Property StateAppointments As Integer
		Get
			' Adds up the agency totals, giving 0 when the list is empty.
			Return If(LocalAgencyActivities IsNot Nothing And LocalAgencyActivities.Count > 0,
			LocalAgencyActivities.Select(Function(e) e.Appointments).Sum(), 0)
		End Get
	End Property

	Public ReadOnly Property StateCheckedIn As Integer
		Get
			Return If(LocalAgencyActivities IsNot Nothing And LocalAgencyActivities.Count > 0,
			LocalAgencyActivities.Select(Function(e) e.CheckedIn).Sum(), 0)
		End Get
	End Property

	Public ReadOnly Property StateInProgress As Integer
		Get
			Return If(LocalAgencyActivities IsNot Nothing And LocalAgencyActivities.Count > 0,
			LocalAgencyActivities.Select(Function(e) e.InProgress).Sum(), 0)
		End Get
	End Property

	Public ReadOnly Property StateCompleted As Integer
		Get
			Return If(LocalAgencyActivities IsNot Nothing And LocalAgencyActivities.Count > 0,
			LocalAgencyActivities.Select(Function(e) e.Completed).Sum(), 0)
		End Get
	End Property

	Private m_IsExpanded As Boolean = False
	Public Property IsExpanded As Boolean
		Get
			Return m_IsExpanded
		End Get
		Set(value As Boolean)
			m_IsExpanded = value
			' Each row's setter raises ExpandedRowChanged, so OnExpandedRowChanged runs once per
			' row and recomputes the flag from the rows. Once the last row is set, every row holds
			' value, so the flag ends equal to it.
			If LocalAgencyActivities IsNot Nothing AndAlso LocalAgencyActivities.Count > 0 Then
				For Each _Row In LocalAgencyActivities
					_Row.IsExpanded = value
				Next
			End If
			RaisePropertyChanged("IsExpanded")
		End Set
	End Property


	Public Property LocalAgencyActivities As List(Of LocalAgencyActivity)

#End Region

#Region " Commands "

	Public ReadOnly Property ViewClinicCommand As ICommand
		Get
			' A new command object is built on every read of this property.
			Return New RelayCommand(Sub(o) ViewClinic(o))
		End Get
	End Property

	Public ReadOnly Property RefreshCommand As ICommand
		Get
			Return New RelayCommand(Sub(o) Refresh())
		End Get
	End Property

	Public ReadOnly Property CancelCommand As ICommand
		Get
			Return New RelayCommand(Sub(o) Cancel())
		End Get
	End Property

#End Region

#End Region

#Region " Constructors "

	Public Sub New()
		' Handle rows being expanded/collapsed so that we can change our own expanded/collapsed appearance.
		AddHandler LocalAgencyActivity.ExpandedRowChanged, AddressOf OnExpandedRowChanged
		' IsStateVisible records whether StateID is among the state agencies the user holds the
		' permission for.
		Dim _States As IList(Of StateAgency) = AppUser.GetStateAgenciesByAppUserAppPermissionCode(AppUser.LoggedInUser.ID, Model.AppPermissionCode.ViewFamilyWorkflowState)
		IsStateVisible = _States.Select(Function(e) e.ID).Contains(StateID)
		' The visible agency IDs are captured once here. Refresh reuses them, so permission
		' changes only show up in a new instance.
		VisibleLocalAgencyIDs = AppUser.GetLocalAgenciesByAppUserAppPermissionCode(AppUser.LoggedInUser.ID, Model.AppPermissionCode.ViewFamilyWorkflowState).Select(Function(e) e.ID).ToArray()

		Initialize()
	End Sub

#End Region

#Region " Methods "

	Private Sub Initialize()
		LocalAgencyActivities = New List(Of LocalAgencyActivity)

		' Ordering by LocalAgencyID keeps the agency order the same on every refresh.
		For Each localAgencySummary In LocalAgencyFamilyWorkflow.GetByStateIDAndDate(StateID, TormevoDate.Today.Date).Where(Function(e) VisibleLocalAgencyIDs.Contains(e.LocalAgencyID)).OrderBy(Function(e) e.LocalAgencyID)
			LocalAgencyActivities.Add(New LocalAgencyActivity(localAgencySummary))
		Next

		' The field is set directly, without pushing the value to the rows. The new rows start
		' collapsed, so both sides agree.
		m_IsExpanded = False

		RaisePropertyChanged("StateAppointments", "StateCheckedIn", "StateInProgress", "StateCompleted", "AverageServiceTime", "LocalAgencyActivities", "IsExpanded")

		HelpLink = Help.State_Family_Workflow_Dashboard
	End Sub

	Private Sub OnExpandedRowChanged()
		If LocalAgencyActivities IsNot Nothing AndAlso LocalAgencyActivities.Count > 0 Then
			' Example: with three rows of which one is expanded, the count is 1 and the state
			' shows as expanded. It collapses only when no row is expanded. Writing the field
			' rather than the property avoids pushing the value back down to the rows.
			m_IsExpanded = LocalAgencyActivities.Where(Function(_Row) _Row.IsExpanded).Count > 0
			RaisePropertyChanged("IsExpanded")
		End If
	End Sub
#End Region

#Region " Command Implementations "

	''' <summary>
	''' The command parameter arrives as an Object and is converted to the clinic ID on the call.
	''' </summary>
	Private Sub ViewClinic(ByVal clinicID As Integer)
		EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {
			.View = "ClinicDashboard",
			.ViewModel = New ClinicDashboard(clinicID)
			})
	End Sub

	Private Sub Refresh()
		' Rebuilds every row from the data store using the permissions captured at construction,
		' and resets expansion to collapsed.
		Initialize()

	End Sub

	Private Sub Cancel()
		' Because the event is Shared, its delegate keeps this instance reachable until it is
		' removed here. If the view is left without Cancel, the handler keeps running on other
		' rows' changes.
		RemoveHandler LocalAgencyActivity.ExpandedRowChanged, AddressOf OnExpandedRowChanged
		EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
	End Sub

#End Region

End Class
