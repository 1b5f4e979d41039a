' View model for the left-hand navigation group of the vendor authorization screens, holding a
' menu list that is swapped in whenever a VendorAuthorizationUpdateLeftNavPanelEvent arrives. A
' clicked NavMenuItem reaches OnNavigate through NavigateCommand and is routed by its View string.
' Most views get a new view model published in a VendorServicesNavigateEvent payload, some open a
' shell popup, and others call VendorShell redirects. FetchAuthStep finds the checklist step named
' by a menu item's link text, loading steps into the vendor's active authorization on first use.
' The current and previous items are remembered so OnRefreshMenu can replay the earlier
' navigation.
Imports Microsoft.Practices.Composite.Events
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events

Public Class VendorAuthorizationNavigationBarGroupVM
	Inherits ViewModelBase

#Region "Property Backers"
	Dim m_NavMenuItems As IList(Of NavMenuItem)
	Dim m_ViewNameContactStatusMapDict As Dictionary(Of String, IList(Of String))
	Dim m_ContactStatusIconImageMapDict As Dictionary(Of Integer, String)
	''' <summary>
	''' Item last routed to; the VendorFoodInstrumentGeneration, HighRisk,
	''' VendorTrainingEventDetails and printout popup cases leave it unchanged.
	''' </summary>
	Dim m_CurrentNavItem As NavMenuItem
	''' <summary>
	''' Overwritten from m_CurrentNavItem at the start of every click, before dispatch, so after a
	''' click on a case that does not update the current item both fields hold the same item.
	''' </summary>
	Dim m_PreviousNavItem As NavMenuItem
#End Region

#Region "Constructors"
	''' <summary>
	''' The subscription is the only way the menu list gets filled; without it NavMenuItems stays
	''' Nothing.
	''' </summary>
	Public Sub New()
		'Add Subscription
		EventAggregatorservice.EventService.GetEvent(Of VendorAuthorizationUpdateLeftNavPanelEvent).Subscribe(AddressOf OnVendorServicesUpdateLeftNavPanel)
	End Sub
#End Region

#Region "Public Properties"
	Public Property NavMenuItems As IList(Of NavMenuItem)
		Get
			Return m_NavMenuItems
		End Get
		Private Set(value As IList(Of NavMenuItem))
			m_NavMenuItems = value
			RaisePropertyChanged("NavMenuItems")
		End Set
	End Property

	Public ReadOnly Property NavigateCommand() As ICommand
		Get
			' A fresh RelayCommand is built on each read, all routing to OnNavigate.
			Return New RelayCommand(AddressOf OnNavigate)
		End Get
	End Property

#End Region

#Region "Public Methods"

#End Region

#Region "Private Methods"
	''' <summary>
	''' The parameter must be a NavMenuItem or Nothing; Nothing is ignored, and any other type makes
	''' CType throw InvalidCastException.
	''' </summary>
	Private Sub OnNavigate(param As Object)
		If param IsNot Nothing Then
			Dim navItem As NavMenuItem = CType(param, NavMenuItem)
			If navItem IsNot Nothing Then
				If Not IsNothing(m_CurrentNavItem) Then
					m_PreviousNavItem = m_CurrentNavItem
				End If
				' Items with a blank View skip dispatch but still reach the expand toggle below,
				' so pure group headers only open and close.
				If Not String.IsNullOrWhiteSpace(navItem.View) Then
					Select Case navItem.View
						Case "VendorAlerts"
							m_CurrentNavItem = navItem
							Dim vm = New VendorAlerts(VendorShell.CurrentVendor.ID)
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "VendorAlerts", .ViewModel = vm})

						Case "VendorDisqualificationManagement"
							m_CurrentNavItem = navItem
							Dim vm = New VendorDisqualificationManagement(VendorShell.CurrentVendor.ID, False)
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "VendorDisqualificationManagement", .ViewModel = vm})

						Case "VendorFoodInstrumentGeneration"
							' Receives the vendor object rather than its ID.
							Dim vm = New VendorFoodInstrumentGeneration(VendorShell.CurrentVendor, True)
                            EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "VendorFoodInstrumentGeneration", .ViewModel = vm})

                        Case "VendorTrainingMasterCalendar"
							m_CurrentNavItem = navItem


						Case "VendorCheckItemFinishPopup"
							m_CurrentNavItem = navItem
							' FetchAuthStep yields Nothing when no step matches, and that value is
							' passed on unchecked.
							Dim step_ = FetchAuthStep(navItem.LinkText)
							Dim vm = New VendorCheckItemFinishPopup(step_)

							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})

						Case "PeerGroupAssignment"
							m_CurrentNavItem = navItem
							Dim vm = New PeerGroupAssignment
							vm.AuthorizationStep = FetchAuthStep(navItem.LinkText)
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})

						Case "VendorCommunicationIndividualPopup"
							m_CurrentNavItem = navItem
							' Published under the fixed view name "VendorCommunication", not
							' navItem.View.
							Dim vm = New VendorCommunication(VendorShell.CurrentVendor.ID, 1)

							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "VendorCommunication", .ViewModel = vm})

						Case "VendorAuthorization"
							m_CurrentNavItem = navItem
							If Not VendorShell.CurrentVendor.IsReAuthorizing Then
								' Reauthorization starts only when none is in progress and the
								' link reads "Re-Authorize" or "Reapply"; the vendor is then
								' reloaded by ID and the fresh object is broadcast so subscribers
								' switch to it.
								If navItem.LinkText = "Re-Authorize" OrElse navItem.LinkText = "Reapply" Then
									VendorShell.CurrentVendor.BeginReauthorization()
									Dim aNewCurrentVM As New Tormevo.Model.Vendor
									aNewCurrentVM = Tormevo.Model.Vendor.GetVendor(VendorShell.CurrentVendor.ID)
									EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(aNewCurrentVM)
								End If
							End If
							' Only these two link texts pass their text into a payload view model;
							' any other text publishes just the view name and leaves the
							' subscriber to resolve the view.
							If navItem.LinkText = "Schedule Training" Or navItem.LinkText = "Training Completed" Then
								Dim vm = New VendorAuthorization(navItem.LinkText)
								EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "VendorAuthorization", .ViewModel = vm})
							Else
								Dim vm = New VendorAuthorization
								EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish("VendorAuthorization")
							End If

						Case "HighRiskIndication"
							Dim vm = New HighRiskIndication(VendorShell.CurrentVendor)
							vm.AppPermissionCode = 20090
							EventAggregatorservice.EventService.GetEvent(Of SetShellPopupVisibilityEvent).Publish(New ShellPopupPayload() With {.ViewModel = vm, .ShowPopup = True})
							' The handler is attached to this popup instance, so a save here leads
							' to OnHighRiskSave's follow-up navigation.
							AddHandler vm.SaveButtonPressed, AddressOf OnHighRiskSave

						Case "HighRiskRemoval"
							Dim vm = New HighRiskRemoval(VendorShell.CurrentVendor)
							vm.AppPermissionCode = 20030
							EventAggregatorservice.EventService.GetEvent(Of SetShellPopupVisibilityEvent).Publish(New ShellPopupPayload() With {.ViewModel = vm, .ShowPopup = True})
							AddHandler vm.SaveButtonPressed, AddressOf OnHighRiskRemovalSave

						Case "VendorBankInformation"
							m_CurrentNavItem = navItem
							' if we are re-authorizing use that vendorauth.id instead of currentvendorauthorization.id
							Dim myVendor As Tormevo.Model.Vendor = VendorShell.CurrentVendor
							Dim vm As VendorBankInformation
							' Picks the authorization by whether
							' ReauthorizationVendorAuthorization is set, not by IsReAuthorizing as
							' the VendorApplication case and FetchAuthStep do.
							If myVendor.ReauthorizationVendorAuthorization IsNot Nothing Then
								vm = New VendorBankInformation(myVendor, myVendor.ReauthorizationVendorAuthorization.ID)
							Else
								vm = New VendorBankInformation(myVendor, myVendor.CurrentVendorAuthorization.ID)
							End If

							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})

						Case "VendorApplication"
							m_CurrentNavItem = navItem
							' The application of the open vendor, for the authorization whose checklist is shown.
							Dim myVendor As Tormevo.Model.Vendor = VendorShell.CurrentVendor
							' Uses the same IsReAuthorizing test as FetchAuthStep, so the
							' application matches the checklist the menu was built from.
							Dim vm = New Vendor(myVendor, If(myVendor.IsReAuthorizing, myVendor.ReauthorizationVendorAuthorization, myVendor.CurrentVendorAuthorization))
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})

						Case "VendorMonitoringVisit"
							m_CurrentNavItem = navItem
							' if we are re-authorizing use that vendorauth.id instead of currentvendorauthorization.id
							Dim myVendor As Tormevo.Model.Vendor = VendorShell.CurrentVendor
							Dim vm As VendorMonitoringVisit
							If myVendor.ReauthorizationVendorAuthorization IsNot Nothing Then
								vm = New VendorMonitoringVisit(myVendor.ReauthorizationVendorAuthorization.ID)
							Else
								vm = New VendorMonitoringVisit(myVendor.CurrentVendorAuthorization.ID)
							End If

							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})

						Case "IssueStampPopup"
							m_CurrentNavItem = navItem
							Dim vm = New IssueStamp()
							vm.WicId = VendorShell.CurrentVendor.WicId
							vm.AuthorizationStep = FetchAuthStep(navItem.LinkText)
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})

						Case "SendAuthorizationPacketPopup"
							m_CurrentNavItem = navItem
							Dim vm = New SendAuthorizationPacket
							Dim specifiedStep = FetchAuthStep(navItem.LinkText)
							vm.AuthorizationStep = specifiedStep
							' Requires the link text to match a step, since a Nothing step makes
							' reading Comment throw NullReferenceException.
							vm.Comment = specifiedStep.Comment
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})

						Case "FiftyPercentAnalysisPopup"
							m_CurrentNavItem = navItem
							Dim vm = New FiftyPercentAnalysis
							vm.AuthorizationStep = FetchAuthStep(navItem.LinkText)
							' Runs after AuthorizationStep is assigned, so the analysis sees the
							' chosen step.
							vm.UpdateAnalysis()
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = navItem.View, .ViewModel = vm})


						Case "VendorTrainingEventDetails"
							' Builds a default meeting on today's application date from 8:00 to
							' 17:00 by parsing the short date string joined with a time, which
							' relies on DateTime.Parse accepting the current culture's own short
							' date format.
							Dim newMeeting As New Meeting() With {.StartTime = DateTime.Parse(String.Concat(Tormevo.Model.TormevoDate.Today.ToShortDateString(), ", 8:00:00")),
																   .EndTime = DateTime.Parse(String.Concat(Tormevo.Model.TormevoDate.Today.ToShortDateString(), ", 17:00:00"))}

							VendorShell.RedirectToVendorTrainingEventDetails(newMeeting)

						Case "FoodBasketAnalyses"
							m_CurrentNavItem = navItem
							VendorShell.RedirectToFoodBasketAnalyses()

						Case "VendorAuthorizationPrintoutPopup"
							Dim vm = New VendorAuthorizationPrintoutPopup(VendorShell.CurrentVendor.ID)
							' With exactly one selection, the close command is executed directly
							' and no shell popup is published; otherwise the popup is shown for
							' the user to choose.
							If vm.SelectionCount = 1 Then
								vm.ShowPopup = True
								vm.BPCloseCommand.Execute(Nothing)
							Else
								EventAggregatorservice.EventService.GetEvent(Of SetShellPopupVisibilityEvent).Publish(New ShellPopupPayload() With {.ViewModel = vm, .ShowPopup = True})
							End If

						Case Else
							m_CurrentNavItem = navItem
							' Unlisted views are published by name only, with no view model.
							EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(navItem.View)
					End Select
				End If

				' Runs after dispatch for any item with children, so a click both navigates and
				' toggles the branch.
				If navItem.Children.Count > 0 Then
					navItem.IsExpanded = Not navItem.IsExpanded
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Looks up a step view model by display name in the authorization the checklist shows: the
	''' reauthorization while IsReAuthorizing is set, the current one otherwise.
	''' </summary>
	Private Function FetchAuthStep(ByVal StepName As String) As VendorAuthorizationStep
		Dim CurrentAuth As Tormevo.Model.VendorAuthorization
		If VendorShell.CurrentVendor.IsReAuthorizing Then
			CurrentAuth = VendorShell.CurrentVendor.ReauthorizationVendorAuthorization
		Else
			CurrentAuth = VendorShell.CurrentVendor.CurrentVendorAuthorization
		End If

		' Steps are fetched by ID only when the cached list is empty. An authorization that truly
		' has no steps is therefore queried again on every call.
		If CurrentAuth.VendorAuthorizationSteps.Count = 0 Then
			Dim authSteps = Tormevo.Model.VendorAuthorization.GetVendorAuthorizationSteps(CurrentAuth.ID)
			Dim cvsCollection As New List(Of Tormevo.Model.VendorAuthorizationStep)
			For Each authorizationStep In authSteps
				cvsCollection.Add(authorizationStep)
			Next
			' Repeats the IsReAuthorizing test so the loaded list is stored on the same
			' authorization that CurrentAuth was taken from.
			If VendorShell.CurrentVendor.IsReAuthorizing Then
				VendorShell.CurrentVendor.ReauthorizationVendorAuthorization.VendorAuthorizationSteps = cvsCollection
			Else
				VendorShell.CurrentVendor.CurrentVendorAuthorization.VendorAuthorizationSteps = cvsCollection
			End If
		End If
		' Steps are converted to view models afresh on each call, so callers never share a step
		' instance.
		Dim stepList = VendorAuthorization.ConvertModelStepsToVMSteps(CurrentAuth.VendorAuthorizationSteps.ToList)

		' Link texts may wrap with CR+LF while step names use a space, so "A" CR LF "B" becomes "A
		' B" before comparing; a lone LF is left as is.
		StepName = StepName.Replace(Chr(13) + Chr(10), " ")
		' The first exact match wins, and no match returns Nothing.
		Return stepList.Where(Function(_S) _S.CheckStepName = StepName).FirstOrDefault
	End Function

	Private Sub OnHighRiskSave()
		' NotifyVendor is a one-shot flag cleared before use, so only the first save after it is
		' set opens a communication; otherwise the user is sent back to the folder.
		If VendorShell.NotifyVendor Then
			VendorShell.NotifyVendor = False
			Dim vm = New VendorCommunication(VendorShell.CurrentVendor.ID, 10)
			EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "VendorCommunication", .ViewModel = vm})
		Else
			VendorShell.RedirectToFolder()
		End If
	End Sub

	Private Sub OnHighRiskRemovalSave()
		If VendorShell.NotifyVendor Then
			VendorShell.NotifyVendor = False
			' Same flow as OnHighRiskSave but opens the communication with type 21 instead of 10.
			Dim vm = New VendorCommunication(VendorShell.CurrentVendor.ID, 21)
			EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "VendorCommunication", .ViewModel = vm})
		Else
			VendorShell.RedirectToFolder()
		End If
	End Sub

	Private Sub OnRefreshMenu()
		' Replays the remembered item; when none exists yet, OnNavigate returns at its null check.
		OnNavigate(m_PreviousNavItem)
	End Sub

	Private Sub OnVendorServicesUpdateLeftNavPanel(newNavMenuItems As IList(Of NavMenuItem))
		' Compares by reference, so republishing the same list instance raises no PropertyChanged,
		' while a new list with equal contents still replaces it.
		If m_NavMenuItems IsNot newNavMenuItems Then
			Me.NavMenuItems = newNavMenuItems
		End If
	End Sub
#End Region

End Class
