' Builds and keeps the vendor-management menus. The top menu holds this module's pages, filtered
' by view name and by connectivity. The left navigation tree has Operations,
' authorization-checklist and training groups, and which items appear depends on the current
' vendor's authorization status and on security access. One shared instance, created lazily
' through Current, subscribes in Initialize to navigation, location and authorization events; the
' handlers run on the UI thread, rebuild menus where needed and then start Navigate on a non-UI
' thread. A left-tree rebuild runs only while ReloadNavPanel is true: InitializeSecurity sets the
' Is...Enabled flags, FindNavPage copies catalog pages, AddVendorPage attaches them, the list is
' published, and the flag is cleared until a location or authorization event sets it again.
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class VendorNavigationManager
    Inherits NavigationManager

#Region "Vars"
    ''' <summary>
    ''' Backing stores for the Is...Enabled properties. InitializeSecurity assigns every one of them
    ''' at the start of each left-panel rebuild, so a value set from outside lasts only until the
    ''' next rebuild.
    ''' </summary>
    Private m_IsDisqualifyEnabled As Boolean
    Private m_IsAppealEnabled As Boolean
    Private m_IsInvestigationEnabled As Boolean
    Private m_IsReAuthEnabled As Boolean
    Private m_IsHighRiskEnabled As Boolean
    Private m_IsHighRiskRemovalEnabled As Boolean
    Private m_IsNotifyVendorEnabled As Boolean
    Private m_IsMonitoringVisitEnabled As Boolean
    Private m_IsInventorySurveyEnabled As Boolean
    Private m_IsEducationalBuyEnabled As Boolean
    Private m_IsPriceSurveysEnabled As Boolean
    Private m_IsReissueStampEnabled As Boolean
    Private m_IsVendorApplicationPrintoutEnabled As Boolean
    Private m_IsVendorTerminateEnabled As Boolean
    Private m_IsPeerGroupAssignmentEnabled As Boolean
    Private m_IsReapplyEnabled As Boolean
    Private m_IsFoodBasketAnalysesEnabled As Boolean

    ''' <summary>
    ''' Shared lock object held by Current while it checks and creates the single instance.
    ''' </summary>
    Private Shared m_SyncLoc As Object = New Object()

#End Region

#Region "Public Variables"
    ''' <summary>
    ''' Rebuilt as a brand-new list on every left-panel rebuild; the list that was last published
    ''' through VendorAuthorizationUpdateLeftNavPanelEvent is the current tree.
    ''' </summary>
    Public Overrides Property LeftNavPanelMenuItems As List(Of NavMenuItem)

    ''' <summary>
    ''' Replaced with a new list each time PopulateTopMenuItems runs, then published through
    ''' VendorServicesUpdateMenuEvent.
    ''' </summary>
    Public Overrides Property TopMenuItems As List(Of NavMenuItem)

    Public Overrides Property StaticMenuItems As Dictionary(Of Integer, Boolean)

#End Region

    ''' <summary>
    ''' The one instance handed out by Current; it stays Nothing until the first read of Current.
    ''' </summary>
    Protected Shared m_Current As VendorNavigationManager
    ''' <summary>
    ''' The first read constructs the manager and calls Initialize, so the event subscriptions are
    ''' made exactly once per instance. Later reads return the same object.
    ''' </summary>
    Public Shared ReadOnly Property Current() As VendorNavigationManager
        Get
            SyncLock m_SyncLoc
                If m_Current Is Nothing Then
                    SyncLock m_SyncLoc
                        m_Current = New VendorNavigationManager
                        m_Current.Initialize()
                    End SyncLock
                End If
            End SyncLock
            Return m_Current
        End Get
    End Property

    ''' <summary>
    ''' If user changed location the reload of nav panel is needed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReloadNavPanel As Boolean = True

#Region "Constructors"
    ''' <summary>
    ''' Private, so instances come only from Current. m_ModuleName is the NavModule name that both
    ''' populate methods use to pick this module's pages.
    ''' </summary>
    Private Sub New()
        m_ModuleName = "Vendor Management"
    End Sub


    ''' <summary>
    ''' Every subscription uses ThreadOption.UIThread, so the handlers below run on the UI thread
    ''' even when the event is published elsewhere. Each navigation handler then moves the actual
    ''' Navigate call onto a non-UI thread.
    ''' </summary>
    Protected Overrides Sub Initialize()
        EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Subscribe(AddressOf OnVendorServicesNavigate, ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateAndForwardBackEvent).Subscribe(AddressOf OnVendorServicesNavigateAndForwardBack, ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateByIDEvent).Subscribe(AddressOf OnVendorServicesNavigateByID, ThreadOption.UIThread)

        'Event to reload Top Menu when new location is selected
        EventAggregatorservice.EventService.GetEvent(Of NewLocationVendorServicesEvent).Subscribe(AddressOf OnNewLocation, ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of VendorAuthorizationEvent).Subscribe(AddressOf OnVendorAuthorization, ThreadOption.UIThread)
    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Takes the pages whose NavModule matches m_ModuleName, in DisplayOrder, and keeps only the
    ''' views named in the Case list. The NavModuleID.HasValue test comes first, so NavModule.Name
    ''' is read only for pages that have a module.
    ''' </summary>
    Sub PopulateTopMenuItems()
        Dim SelectedNMs = From _P As NavPage In NavigationManager.m_AllNavPages
                          Where _P.NavModuleID.HasValue AndAlso _P.NavModule.Name = m_ModuleName
                          Order By _P.DisplayOrder
        TopMenuItems = New List(Of NavMenuItem)
        For Each NP As NavPage In SelectedNMs
            'filtering for Foodbasket and Compliancebuy
            Select Case NP.View
                ' A page of this module whose View is not named here is never added to the top
                ' menu, even though the query above selected it.
                Case "VendorPreScreen",
                    "VendorGeographicAreas",
                    "FoodBasket",
                    "PeerGroups",
                    "VendorSearch",
                    "VendorPriceSurveySearch",
                    "VendorCommunication",
                    "VendorFoodInstrumentGeneration",
                    "ComplianceBuyDetail",
                    "ViolationDefinitions",
                    "VendorTipReport",
                    "VendorRiskAnalysis",
                    "MinimumInventoryDefinitions",
                    "VendorPortalVendorSearch",
                    "VendorPortalUsers",
                    "ManageVendorForms"

                    'Do not remove the cases! It will resulst in wrong behavour.
                    If DisconnectedParameters.Online Then
                        ' When online, every listed view is added as a root item (Parent Nothing).
                        TopMenuItems.Add(New NavMenuItem With {.NavPage = NP, .Parent = Nothing})
                    Else
                        ' When disconnected, only pages flagged AllowDisconnected are added. A
                        ' listed page without that flag disappears from the top menu while
                        ' offline.
                        If NP.AllowDisconnected Then
                            TopMenuItems.Add(New NavMenuItem With {.NavPage = NP, .Parent = Nothing})
                        End If
                    End If
            End Select
        Next

        ' Subscribers receive the same list instance that is stored in TopMenuItems.
        EventAggregatorservice.EventService.GetEvent(Of VendorServicesUpdateMenuEvent).Publish(TopMenuItems)
    End Sub

    ''' <summary>
    ''' Clears VendorShell.WorkingWICTask, runs view-specific checks, and may stop before
    ''' navigating. Views that reach the end are navigated with the payload's view model and
    ''' IgnoreDirtyPageMessage.
    ''' </summary>
    Private Sub OnVendorServicesNavigate(payload As NavMgrNavigationPayload)
        VendorShell.WorkingWICTask = Nothing

        Select Case payload.View
            Case "CommunicationIndividualPopup",
                    "ComplianceBuy",
                    "FiftyPercentAnalysisPopup",
                    "HighRiskIndication",
                    "HighRiskRemoval",
                    "IssueStampPopup",
                    "OpenVendorTrainingSchedule",
                    "PeerGroupAssignment",
                    "RiskReasonPopup",
                    "SendAuthorizationPacketPopup",
                    "VendorAlerts",
                    "VendorAppeal",
                    "VendorAuthorization",
                    "VendorAuthorizationTrainingSchedule",
                    "VendorBankInformation",
                    "VendorCheckItemFinishPopup",
                    "VendorCommunicationIndividualPopup",
                    "VendorDisqualificationManagement",
                    "VendorFolder",
                    "VendorInventorySurveyManagement",
                    "VendorInvestigation",
                    "VendorMonitoringVisit",
                    "VendorPriceSurveys",
                    "VendorTerminate",
                    "VendorTrainingEventDetails",
                    "VendorTrainingSchedule"
                ' These views rebuild the left panel before navigating.
                ' PopulateLeftNavPanelMenuItems does nothing unless ReloadNavPanel is true, so for
                ' an unchanged vendor this call is cheap.
                PopulateLeftNavPanelMenuItems()
            Case "FoodBasketAnalyses", "FoodBasketAnalysis"
                PopulateLeftNavPanelMenuItems()
                ' The panel is rebuilt first, but without a peer-group assignment the user gets
                ' the message and no navigation takes place.
                If Not VendorShell.HasPeerGroupAssignment Then
                    VendorShell.ShowNoPeerGroupAssignmentMessage()
                    Return
                End If
            Case "VendorCommunication"
                ' If VendorShell refuses, the handler returns and Navigate is never started.
                If Not VendorShell.CanNavigateToVendorCommunication Then
                    Return
                End If
            ' Named alone (the vendor folder's "application info"), it is the open vendor's application, as the left panel opens it.
            Case "VendorApplication"
                ' A view model supplied in the payload is kept. Otherwise one is built for the
                ' current vendor, using ReauthorizationVendorAuthorization while IsReAuthorizing
                ' is true and CurrentVendorAuthorization otherwise, the same choice the checklist
                ' makes.
                If payload.ViewModel Is Nothing Then payload.ViewModel = New Vendor(VendorShell.CurrentVendor, If(VendorShell.CurrentVendor.IsReAuthorizing, VendorShell.CurrentVendor.ReauthorizationVendorAuthorization, VendorShell.CurrentVendor.CurrentVendorAuthorization))
        End Select

        ' The lambda captures payload, so Navigate sees any ViewModel assigned above. It runs off
        ' the UI thread.
        StartAsynchronousTasksOnNonUIThread(Sub() Navigate(payload.View, payload.ViewModel, Nothing, True, Nothing, Nothing, payload.IgnoreDirtyPageMessage))
    End Sub

    ''' <summary>
    ''' Skips the per-view checks of OnVendorServicesNavigate. Its only other difference is the
    ''' fifth argument to Navigate: a callback that sets m_NavigateForwardToPreviousPage to True.
    ''' </summary>
    Private Sub OnVendorServicesNavigateAndForwardBack(payload As NavMgrNavigationPayload)
        VendorShell.WorkingWICTask = Nothing

        StartAsynchronousTasksOnNonUIThread(Sub() Navigate(payload.View, payload.ViewModel, Nothing, True, Sub() Me.m_NavigateForwardToPreviousPage = True, Nothing, payload.IgnoreDirtyPageMessage))
    End Sub

    ''' <summary>
    ''' An ID missing from NavPageIDDictionary, or mapped to Nothing, is ignored. Otherwise the
    ''' page's View is navigated with Navigate's remaining arguments left at their defaults.
    ''' </summary>
    Private Sub OnVendorServicesNavigateByID(navPageID As Integer)
        Dim page As NavPage = Nothing
        If NavigationManager.NavPageIDDictionary.TryGetValue(navPageID, page) Then
            If page IsNot Nothing Then
                StartAsynchronousTasksOnNonUIThread(Sub() Navigate(page.View))
            End If
        End If
    End Sub

    Private Sub OnNewLocation(param As Object)
        ' the reload of left nav item is needed
        ReloadNavPanel = True
        ' The top menu is rebuilt at once. The left panel is only marked stale here and is rebuilt
        ' on the next PopulateLeftNavPanelMenuItems call.
        PopulateTopMenuItems()
    End Sub

    Private Sub OnVendorAuthorization(param As Object)
        ' the reload of left nav item is needed
        ReloadNavPanel = True
        ' Unlike OnNewLocation, this rebuilds the left panel immediately and publishes it.
        PopulateLeftNavPanelMenuItems()
    End Sub

#End Region

#Region "Methods"

    'Vendor Authorization
    'previous the left navigation menu popupate function is only called once. Althrough the left navigation manager is a singleton, but the menu was still being populated for each vendor
    'Now using ReloadNavPanel as a flag, reload only if the flag is true
    Protected Overrides Sub PopulateLeftNavPanelMenuItems()

        If ReloadNavPanel = True Then

            ' for vendor authorization, need to check security flags on the buttons displayed, this InitializeSecurity function will set proper flags for the security purpose
            InitializeSecurity()

            Dim SelectedNMs = (From _P As NavPage In NavigationManager.m_AllNavPages
                           Where _P.NavModuleID.HasValue AndAlso _P.NavModule.Name = m_ModuleName
                           Order By _P.DisplayOrder).ToList()

            If IsNothing(LeftNavPanelMenuItems) Then
                LeftNavPanelMenuItems = New List(Of NavMenuItem)
            End If

            Dim operationNavPageItem As NavMenuItem = New NavMenuItem

            ' Both flags come from the current authorization, even when the vendor is
            ' re-authorizing. bNewApp only affects the Create Training item, and bApproved affects
            ' the Operations expansion, the checklist choice and Create Training.
            Dim bNewApp As Boolean = (VendorShell.CurrentVendor.CurrentVendorAuthorization.VendorAuthorizationStatus.ID = 1)
            Dim bApproved As Boolean = (VendorShell.CurrentVendor.CurrentVendorAuthorization.VendorAuthorizationStatus.ID = 3)

            ' add Operation for all including Re-Authorizing vendor 
            LeftNavPanelMenuItems = New List(Of NavMenuItem)

            ' A group header with no View. It starts collapsed for a vendor whose current status
            ' is 3 and expanded otherwise.
            Dim OperationsNP = New NavMenuItem With {.NavPage = New NavPage With {.LinkText = "Operations"}, .Parent = Nothing, .IsExpanded = Not bApproved}
            OperationsNP.Children = New List(Of NavMenuItem)
            AddVendorPage(FindNavPage("VendorSearch"),
                          "Search",
                          Nothing,,, "mag_glass.png")
            AddVendorPage(FindNavPage("VendorPreScreen"), "New Vendor Application",,,, "new_applicant.png")
            AddVendorPage(FindNavPage("VendorFolder"), "History",,,, "FolderDoc16x.gif")

            AddVendorPage(FindNavPage("VendorCommunication"), "Communication",,,, "DocumentList.gif")
            ' OperationsNP is in the tree before its children are added. Children added later
            ' still appear, because the tree holds the same object.
            LeftNavPanelMenuItems.Add(OperationsNP)

            ' Each conditional item below depends on a flag set by InitializeSecurity at the top
            ' of this rebuild. Some getters also require security access.
            If IsAppealEnabled Then
                AddVendorPage(FindNavPage("VendorAppeal"), "Appeal", OperationsNP)
            End If

            AddVendorPage(FindNavPage("VendorAlerts"), "Create Alert", OperationsNP,,, "alert.png")
            If IsFoodBasketAnalysesEnabled Then
                AddVendorPage(FindNavPage("FoodBasketAnalyses"), "Food Basket Analyses", OperationsNP)
            End If

            If IsDisqualifyEnabled Then
                AddVendorPage(FindNavPage("VendorDisqualificationManagement"), "Disqualify", OperationsNP)
            End If


            If IsEducationalBuyEnabled Then AddVendorPage(FindNavPage("VendorFoodInstrumentGeneration"), "Educational Buy", OperationsNP)

            If IsInventorySurveyEnabled Then AddVendorPage(FindNavPage("VendorInventorySurveyManagement"), "Inventory Survey", OperationsNP)

            If IsMonitoringVisitEnabled Then AddVendorPage(FindNavPage("VendorMonitoringVisit"), "Monitoring Visit", OperationsNP)

            If IsNotifyVendorEnabled Then AddVendorPage(FindNavPage("VendorCommunicationIndividualPopup"), "Notify Vendor", OperationsNP)

            If IsInvestigationEnabled Then AddVendorPage(FindNavPage("VendorInvestigation"), "Open Investigation", OperationsNP)

            If IsPriceSurveysEnabled Then AddVendorPage(FindNavPage("VendorPriceSurveys"), "Price Surveys", OperationsNP)


            ' Re-Authorize and Reapply both open the VendorAuthorization view. FindNavPage returns
            ' a separate copy for each, so each keeps its own label.
            If IsReAuthEnabled Then AddVendorPage(FindNavPage("VendorAuthorization"), "Re-Authorize", OperationsNP)

            If IsReapplyEnabled Then
                AddVendorPage(FindNavPage("VendorAuthorization"), "Reapply", OperationsNP)
            End If
            If IsHighRiskEnabled Then
                AddVendorPage(FindNavPage("HighRiskIndication"), "Add/Edit High Risk", OperationsNP)
            End If
            ' Needs both the flag and a vendor that is currently high risk, so an eligible user
            ' sees Remove High Risk only when there is something to remove.
            If IsHighRiskRemovalEnabled AndAlso VendorShell.CurrentVendor.IsHighRisk Then
                AddVendorPage(FindNavPage("HighRiskRemoval"), "Remove High Risk", OperationsNP)
            End If

            If IsReissueStampEnabled Then AddVendorPage(FindNavPage("IssueStampPopup"), "Re-Issue Stamp", OperationsNP)

            If IsPeerGroupAssignmentEnabled Then
                AddVendorPage(FindNavPage("PeerGroupAssignment"), "Peer Group Assignment", OperationsNP)
            End If

            If IsVendorApplicationPrintoutEnabled Then
                ' Built in place rather than looked up, so this item appears whenever the flag is
                ' on, whether or not the catalog has a page for that view.
                AddVendorPage(New NavPage With {.LinkText = "Print Application", .View = "VendorAuthorizationPrintoutPopup"}, "Print Application", OperationsNP)
            End If

            If IsVendorTerminateEnabled Then
                AddVendorPage(FindNavPage("VendorTerminate"), "Terminate Vendor", OperationsNP)
            End If


            If bApproved Or VendorShell.CurrentVendor.IsReAuthorizing() Then
                ' Authorization Checklist
                Dim authNP = New NavMenuItem With {.NavPage = New NavPage With {.LinkText = StringTable.Labels.VendorAuthorizationQuickLinkLabel}, .Parent = Nothing, .IsExpanded = True}

                LeftNavPanelMenuItems.Add(authNP)
                If IsNothing(authNP.Children) Then
                    authNP.Children = New List(Of NavMenuItem)
                End If

                Dim _CurrentAuthorization As Tormevo.Model.VendorAuthorization
                ' Same choice as the VendorApplication navigation: the re-authorization record
                ' while re-authorizing, else the current one. Its ID selects the steps to load.
                If VendorShell.CurrentVendor.IsReAuthorizing() Then
                    _CurrentAuthorization = VendorShell.CurrentVendor.ReauthorizationVendorAuthorization
                Else
                    _CurrentAuthorization = VendorShell.CurrentVendor.CurrentVendorAuthorization
                End If
                Dim ModelAuthorizationSteps = Tormevo.Model.VendorAuthorization.GetVendorAuthorizationSteps(_CurrentAuthorization.ID)
                Dim authorizationStepViewModels = VendorAuthorization.ConvertModelStepsToVMSteps(ModelAuthorizationSteps)

                AddVendorPage(FindNavPage("VendorAuthorization"), "Authorization Checklist", authNP, , , "applicant.gif")
                ' Items follow the order of the converted steps. Each known step name maps to a
                ' view and is passed with IsAuthorization True, so AddVendorPage gives it a
                ' finished or required icon. Several names share VendorCheckItemFinishPopup.
                For Each [step] As VendorAuthorizationStep In authorizationStepViewModels
                    Select Case [step].CheckStepName
                        Case "Application Received"
                            AddVendorPage(FindNavPage("VendorApplication"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Signed Agreement"
                            AddVendorPage(FindNavPage("VendorCheckItemFinishPopup"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Determine Peer Group"
                            AddVendorPage(FindNavPage("PeerGroupAssignment"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Monitoring Visit"
                            AddVendorPage(FindNavPage("VendorMonitoringVisit"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Schedule Training"
                            AddVendorPage(FindNavPage("VendorAuthorizationTrainingSchedule"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Training Completed"
                            AddVendorPage(FindNavPage("VendorCheckItemFinishPopup"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Price Survey Analysis"
                            AddVendorPage(FindNavPage("VendorPriceSurveys"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Inventory Survey"
                            AddVendorPage(FindNavPage("VendorInventorySurveyManagement"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Infant Formula Supplier Verified"
                            AddVendorPage(FindNavPage("VendorCheckItemFinishPopup"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Issue Stamp"
                            AddVendorPage(FindNavPage("IssueStampPopup"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Authorization Packet"
                            AddVendorPage(FindNavPage("SendAuthorizationPacketPopup"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Vendor Bank Information"
                            AddVendorPage(FindNavPage("VendorBankInformation"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "50% Vendor Analysis"
                            AddVendorPage(FindNavPage("FiftyPercentAnalysisPopup"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Geographic Area" 'Changed from Geographic Areas on 10/29/2019 as that checklist item can't be found in database.
                            AddVendorPage(FindNavPage("VendorGeographicAreas"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case "Food Basket Analysis"
                            AddVendorPage(FindNavPage("FoodBasketAnalyses"), [step].CheckStepName, authNP, True, [step], Nothing)
                        Case Else
                            ' A step whose name matches no case appears, as a generic finish
                            ' popup, only when it is not system-defined. An unmatched
                            ' system-defined step gets no menu item.
                            If Not [step].IsSystemDefined Then
                                AddVendorPage(FindNavPage("VendorCheckItemFinishPopup"), [step].CheckStepName, authNP, True, [step], Nothing)
                            End If
                    End Select
                Next
            Else
                AddVendorPage(FindNavPage("VendorAuthorization"), "Vendor Authorization", , , , "applicant.gif")
            End If

            ' add Training Events logic for non-disqualified vendor
            If Not VendorShell.CurrentVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = 8 Then
                ' Training Events is skipped only for current status ID 8. Every other status gets
                ' the group, expanded.
                Dim TrainingEventsNP = New NavMenuItem With {.NavPage = New NavPage With {.LinkText = "Training Events"}, .Parent = Nothing, .IsExpanded = True}
                LeftNavPanelMenuItems.Add(TrainingEventsNP)
                If IsNothing(TrainingEventsNP.Children) Then
                    TrainingEventsNP.Children = New List(Of NavMenuItem)
                End If
                AddVendorPage(FindNavPage("VendorTrainingSchedule"), "Vendor Training Events", TrainingEventsNP)
                AddVendorPage(FindNavPage("OpenVendorTrainingSchedule"), "Schedule Training", TrainingEventsNP)
                ' Create Training is offered only for status 1 or 3 (bNewApp or bApproved). Other
                ' statuses get only the two schedule links.
                If (bNewApp Or bApproved) Then
                    AddVendorPage(FindNavPage("VendorTrainingEventDetails"), "Create Training", TrainingEventsNP)
                End If
            End If

            ' avoid reload
            ReloadNavPanel = False

            ' Published after the flag is cleared, so a subscriber that triggers another populate
            ' call gets no second rebuild.
            EventAggregatorservice.EventService.GetEvent(Of VendorAuthorizationUpdateLeftNavPanelEvent).Publish(LeftNavPanelMenuItems)
        End If

    End Sub

    ''' <summary>
    ''' Looks the view up in m_AllAvailNavPages, not m_AllNavPages, and takes the lowest
    ''' DisplayOrder when several pages share the view.
    ''' </summary>
    Public Function FindNavPage(View As String) As NavPage
        'filtering nav pages from pre-set navigation page list based on view. 
        Dim naviPage = (From _P As NavPage In NavigationManager.m_AllAvailNavPages
                      Where _P.NavModuleID.HasValue AndAlso _P.View = View
                      Order By _P.DisplayOrder).FirstOrDefault()

        ' An unknown view yields Nothing, and AddVendorPage then skips the item without error.
        If IsNothing(naviPage) Then
            Return Nothing
        End If
        'create a copy of navPage entity. So cells on different menu items will not be referencing to same object.
        Dim nPage As New NavPage With {.DisplayOrder = naviPage.DisplayOrder,
                                           .LinkText = naviPage.LinkText,
                                           .LinkTextWithAccessKey = naviPage.LinkTextWithAccessKey,
                                           .View = naviPage.View,
                                           .ViewModel = naviPage.ViewModel}

        ' AddVendorPage overwrites LinkText on the page it receives. With a shared catalog object,
        ' labelling Reapply would also rename Re-Authorize and change the catalog itself. The copy
        ' carries only the five properties listed.
        Return nPage
    End Function

    ''' <summary>
    ''' Returns True when any page in m_AllNavPages has exactly this LinkText. AddVendorPage uses
    ''' the result as IsEnabled for checklist items.
    ''' </summary>
    Public Function GetActiveForVendorAuthorization(_LinkText As String) As Boolean
        Dim NavPages As List(Of NavPage) = (From m As NavPage In NavigationManager.m_AllNavPages Where m.LinkText Like "%Food%").ToList
        Return NavigationManager.m_AllNavPages.Any(Function(o) o.LinkText = _LinkText)
    End Function

    ''' <summary>
    ''' Add page to Nav tree
    ''' </summary>
    ''' <param name="Page"></param>
    ''' <param name="PageName"></param>
    ''' <param name="Parent"></param>
    ''' <remarks></remarks>
    Public Sub AddVendorPage(Page As NavPage, PageName As String, Optional ByRef Parent As NavMenuItem = Nothing, Optional IsAuthorization As Boolean = False, Optional AuthStep As VendorAuthorizationStep = Nothing, Optional Icon As String = Nothing)

        ' Lets callers pass FindNavPage's result directly: a missing page adds nothing.
        If IsNothing(Page) Then Return

        ' Every item gets an empty Children list, so later calls can add to it as a parent.
        Dim NMI As New NavMenuItem With {.NavPage = Page, .Parent = Parent}
        NMI.Children = New List(Of NavMenuItem)
        'specific portion of code for  only vendor authorization part.
        If IsAuthorization AndAlso AuthStep IsNot Nothing Then
            If AuthStep.IsFinished Then
                ' Checklist items take their icon from the step's IsFinished state, and any Icon
                ' argument is ignored. Both paths are pack URIs into the Tormevo.Clinic.View
                ' assembly's Resources/Images.
                NMI.Icon = "/Tormevo.Clinic.View;component/Resources/Images/GreenCheck.png"
            Else
                NMI.Icon = "/Tormevo.Clinic.View;component/Resources/Images/required.png"
            End If
            NMI.IsEnabled = GetActiveForVendorAuthorization(Page.LinkText)
        Else
            If Not String.IsNullOrWhiteSpace(Icon) Then
                ' Other items get an icon only when a non-blank file name is passed, appended to
                ' the same resource folder.
                NMI.Icon = "/Tormevo.Clinic.View;component/Resources/Images/" + Icon
            End If
        End If
        ' The displayed label is always the caller's PageName, whatever the catalog text was.
        NMI.NavPage.LinkText = PageName

        If Not IsNothing(Parent) Then
            ' The child records its parent's NavPage ID and is appended to the parent's Children,
            ' which must already exist; every group header above creates its list first.
            NMI.NavPage.ParentID = Parent.NavPage.ID
            Parent.Children.Add(NMI)
        Else
            ' Without a parent the item becomes a root entry, so LeftNavPanelMenuItems must
            ' already hold a list.
            LeftNavPanelMenuItems.Add(NMI)
        End If
    End Sub


    ''' <summary>
    ''' Recomputes all seventeen menu flags from the current authorization's
    ''' VendorAuthorizationStatusID, the vendor's properties and security access. Example: status 7,
    ''' DoNotContact False, IsDisqualifiedReapplyEnabled True leaves Appeal, Notify Vendor and Print
    ''' Application on. Reapply also shows if access 20003 is granted. Everything else is off.
    ''' </summary>
    Public Sub InitializeSecurity()

        ' Start from all-on defaults. A status ID with no Case below keeps them, so such a vendor
        ' sees every flagged item except Food Basket Analyses.
        IsDisqualifyEnabled = True
        IsAppealEnabled = True
        IsInvestigationEnabled = True
        IsReAuthEnabled = True
        IsReapplyEnabled = True
        IsHighRiskEnabled = True
        IsHighRiskRemovalEnabled = True
        IsNotifyVendorEnabled = True
        IsMonitoringVisitEnabled = True
        IsInventorySurveyEnabled = True
        IsEducationalBuyEnabled = True
        IsPriceSurveysEnabled = True
        IsReissueStampEnabled = True
        IsVendorTerminateEnabled = True
        IsPeerGroupAssignmentEnabled = True
        ' Food Basket Analyses starts off, and only status 1 turns it on.
        IsFoodBasketAnalysesEnabled = False
        ' No case changes this flag, so Print Application is offered for every status.
        IsVendorApplicationPrintoutEnabled = True

        ' Each Case overwrites the defaults for its status. The security checks inside Case 1 can
        ' only switch items off.
        Select Case VendorShell.CurrentVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID

            ' Status 3 turns off every action except Notify Vendor, which depends only on
            ' DoNotContact, and the untouched printout flag.
            Case 3
                IsDisqualifyEnabled = False
                IsAppealEnabled = False
                IsInvestigationEnabled = False
                IsReAuthEnabled = False
                IsReapplyEnabled = False
                IsHighRiskEnabled = False
                IsHighRiskRemovalEnabled = False
                If VendorShell.CurrentVendor.DoNotContact Then
                    IsNotifyVendorEnabled = False
                Else
                    IsNotifyVendorEnabled = True
                End If
                IsMonitoringVisitEnabled = False
                IsInventorySurveyEnabled = False
                IsEducationalBuyEnabled = False
                IsPriceSurveysEnabled = False
                IsReissueStampEnabled = False
                IsVendorTerminateEnabled = False
                IsPeerGroupAssignmentEnabled = False
            ' Statuses 7 and 8 keep Appeal on and let IsDisqualifiedReapplyEnabled decide Reapply.
            ' All other actions are off, apart from Notify Vendor (by DoNotContact) and the
            ' printout.
            Case 7
                IsDisqualifyEnabled = False
                IsAppealEnabled = True
                IsInvestigationEnabled = False
                IsReAuthEnabled = False
                IsReapplyEnabled = VendorShell.CurrentVendor.IsDisqualifiedReapplyEnabled
                IsHighRiskEnabled = False
                IsHighRiskRemovalEnabled = False
                If VendorShell.CurrentVendor.DoNotContact Then
                    IsNotifyVendorEnabled = False
                Else
                    IsNotifyVendorEnabled = True
                End If
                IsMonitoringVisitEnabled = False
                IsInventorySurveyEnabled = False
                IsEducationalBuyEnabled = False
                IsPriceSurveysEnabled = False
                IsReissueStampEnabled = False
                IsVendorTerminateEnabled = False
                IsPeerGroupAssignmentEnabled = False
            Case 8
                IsDisqualifyEnabled = False
                IsAppealEnabled = True
                IsInvestigationEnabled = False
                IsReAuthEnabled = False
                IsReapplyEnabled = VendorShell.CurrentVendor.IsDisqualifiedReapplyEnabled
                IsHighRiskEnabled = False
                IsHighRiskRemovalEnabled = False
                ' Like the other cases, case 8 turns Notify Vendor on only when the vendor
                ' is not DoNotContact.
                If VendorShell.CurrentVendor.DoNotContact Then
                    IsNotifyVendorEnabled = False
                Else
                    IsNotifyVendorEnabled = True
                End If
                IsMonitoringVisitEnabled = False
                IsInventorySurveyEnabled = False
                IsEducationalBuyEnabled = False
                IsPriceSurveysEnabled = False
                IsReissueStampEnabled = False
                IsVendorTerminateEnabled = False
                IsPeerGroupAssignmentEnabled = False
            ' Statuses 5, 4 and 2 match 7 and 8 except that Reapply follows IsCompletelyAppealed.
            Case 5
                IsDisqualifyEnabled = False
                IsAppealEnabled = True
                IsInvestigationEnabled = False
                IsReAuthEnabled = False
                IsReapplyEnabled = VendorShell.CurrentVendor.IsCompletelyAppealed
                IsHighRiskEnabled = False
                IsHighRiskRemovalEnabled = False
                If VendorShell.CurrentVendor.DoNotContact Then
                    IsNotifyVendorEnabled = False
                Else
                    IsNotifyVendorEnabled = True
                End If
                IsMonitoringVisitEnabled = False
                IsInventorySurveyEnabled = False
                IsEducationalBuyEnabled = False
                IsPriceSurveysEnabled = False
                IsReissueStampEnabled = False
                IsVendorTerminateEnabled = False
                IsPeerGroupAssignmentEnabled = False
            Case 4
                IsDisqualifyEnabled = False
                IsAppealEnabled = True
                IsInvestigationEnabled = False
                IsReAuthEnabled = False
                IsReapplyEnabled = VendorShell.CurrentVendor.IsCompletelyAppealed
                IsHighRiskEnabled = False
                IsHighRiskRemovalEnabled = False
                If VendorShell.CurrentVendor.DoNotContact Then
                    IsNotifyVendorEnabled = False
                Else
                    IsNotifyVendorEnabled = True
                End If
                IsMonitoringVisitEnabled = False
                IsInventorySurveyEnabled = False
                IsEducationalBuyEnabled = False
                IsPriceSurveysEnabled = False
                IsReissueStampEnabled = False
                IsVendorTerminateEnabled = False
                IsPeerGroupAssignmentEnabled = False
            Case 2
                IsDisqualifyEnabled = False
                IsAppealEnabled = True
                IsInvestigationEnabled = False
                IsReAuthEnabled = False
                IsReapplyEnabled = VendorShell.CurrentVendor.IsCompletelyAppealed
                IsHighRiskEnabled = False
                IsHighRiskRemovalEnabled = False
                If VendorShell.CurrentVendor.DoNotContact Then
                    IsNotifyVendorEnabled = False
                Else
                    IsNotifyVendorEnabled = True
                End If
                IsMonitoringVisitEnabled = False
                IsInventorySurveyEnabled = False
                IsEducationalBuyEnabled = False
                IsPriceSurveysEnabled = False
                IsReissueStampEnabled = False
                IsVendorTerminateEnabled = False
                IsPeerGroupAssignmentEnabled = False
            ' Status 1 keeps the all-on defaults and removes only what the user lacks access to or
            ' what the vendor's state rules out.
            Case 1
                ' new application or re-application
                If Not HasInvestigationPermission Then
                    ' Comes from HasInvestigationPermission, the same kind of check as the
                    ' HasAccess calls below.
                    IsInvestigationEnabled = False
                End If

                ' Each access code guards one item. A missing access turns that item off, and a
                ' granted access leaves the default True.
                If Not SecurityManager.HasAccess(20048, True) Then
                    IsDisqualifyEnabled = False
                End If
                If Not SecurityManager.HasAccess(20007, True) Then
                    IsPriceSurveysEnabled = False
                End If
                If Not SecurityManager.HasAccess(20046, True) Then
                    IsAppealEnabled = False
                End If
                If Not SecurityManager.HasAccess(20090, True) Then
                    IsHighRiskEnabled = False
                End If
                If Not SecurityManager.HasAccess(20030, True) Then
                    IsHighRiskRemovalEnabled = False
                End If
                If Not SecurityManager.HasAccess(20123, True) Then
                    IsVendorTerminateEnabled = False
                End If
                If VendorShell.CurrentVendor.DoNotContact Then
                    IsNotifyVendorEnabled = False
                Else
                    IsNotifyVendorEnabled = True
                End If

                ' Re-Authorize follows the vendor's IsAuthorizeReauthorizeEnabled, and the getter
                ' further requires access 20003.
                IsReAuthEnabled = VendorShell.CurrentVendor.IsAuthorizeReauthorizeEnabled
                ' Reapply is never offered at status 1.
                IsReapplyEnabled = False
                ' The only place the food-basket flag is switched on. The getter still requires
                ' access 20126.
                IsFoodBasketAnalysesEnabled = True
        End Select


    End Sub

    ''' <summary>
    ''' Plain wrapper around its backing field, as are most flag properties below. The getters of
    ''' IsReAuthEnabled, IsReapplyEnabled and IsFoodBasketAnalysesEnabled add an access check.
    ''' </summary>
    Public Property IsDisqualifyEnabled As Boolean
        Set(value As Boolean)
            m_IsDisqualifyEnabled = value
        End Set
        Get
            Return m_IsDisqualifyEnabled
        End Get
    End Property

    Public Property IsAppealEnabled() As Boolean
        Set(ByVal value As Boolean)
            m_IsAppealEnabled = value
        End Set
        Get
            Return m_IsAppealEnabled
        End Get
    End Property


    Public Property IsInvestigationEnabled() As Boolean
        Set(ByVal value As Boolean)
            m_IsInvestigationEnabled = value
        End Set
        Get
            Return m_IsInvestigationEnabled
        End Get
    End Property


    ''' <summary>
    ''' The setter only stores the request. A True value reads as False unless SecurityManager
    ''' grants access 20003, so the menu hides Re-Authorize for users without it.
    ''' </summary>
    Public Property IsReAuthEnabled() As Boolean
        Get
            Return m_IsReAuthEnabled AndAlso SecurityManager.HasAccess(20003, True)
        End Get
        Set(ByVal value As Boolean)
            m_IsReAuthEnabled = value
        End Set
    End Property

    Public Property IsHighRiskEnabled As Boolean
        Set(value As Boolean)
            m_IsHighRiskEnabled = value
        End Set
        Get
            Return m_IsHighRiskEnabled
        End Get
    End Property

    Public Property IsHighRiskRemovalEnabled As Boolean
        Set(value As Boolean)
            m_IsHighRiskRemovalEnabled = value
        End Set
        Get
            Return m_IsHighRiskRemovalEnabled
        End Get
    End Property

    Public Property IsNotifyVendorEnabled() As Boolean
        Get
            Return m_IsNotifyVendorEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsNotifyVendorEnabled = value
        End Set
    End Property

    Public Property IsMonitoringVisitEnabled() As Boolean
        Get
            Return m_IsMonitoringVisitEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsMonitoringVisitEnabled = value
        End Set
    End Property

    Public Property IsInventorySurveyEnabled() As Boolean
        Get
            Return m_IsInventorySurveyEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsInventorySurveyEnabled = value
        End Set
    End Property

    Public Property IsEducationalBuyEnabled() As Boolean
        Get
            Return m_IsEducationalBuyEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsEducationalBuyEnabled = value
        End Set
    End Property

    Public Property IsPriceSurveysEnabled() As Boolean
        Get
            Return m_IsPriceSurveysEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsPriceSurveysEnabled = value
        End Set
    End Property

    Public Property IsReissueStampEnabled() As Boolean
        Get
            Return m_IsReissueStampEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsReissueStampEnabled = value
        End Set
    End Property

    Public Property IsVendorApplicationPrintoutEnabled() As Boolean
        Get
            Return m_IsVendorApplicationPrintoutEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsVendorApplicationPrintoutEnabled = value
        End Set
    End Property

    Public Property IsVendorTerminateEnabled() As Boolean
        Get
            Return m_IsVendorTerminateEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsVendorTerminateEnabled = value
        End Set
    End Property

    Public Property IsPeerGroupAssignmentEnabled As Boolean
        Set(value As Boolean)
            m_IsPeerGroupAssignmentEnabled = value
        End Set
        Get
            Return m_IsPeerGroupAssignmentEnabled
        End Get
    End Property

    ''' <summary>
    ''' Shares access 20003 with IsReAuthEnabled, so a user without it sees neither Reapply nor
    ''' Re-Authorize.
    ''' </summary>
    Public Property IsReapplyEnabled() As Boolean
        Get
            Return m_IsReapplyEnabled AndAlso SecurityManager.HasAccess(20003, True)
        End Get
        Set(ByVal value As Boolean)
            m_IsReapplyEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Read only by Case 1 of InitializeSecurity, where a missing access turns Open Investigation
    ''' off.
    ''' </summary>
    Public ReadOnly Property HasInvestigationPermission As Boolean
        Get
            Return SecurityManager.HasAccess(23000, True)
        End Get
    End Property

    ''' <summary>
    ''' True only after Case 1 of InitializeSecurity set the field and SecurityManager grants access
    ''' 20126. Both conditions must hold for the Operations item to appear.
    ''' </summary>
    Public Property IsFoodBasketAnalysesEnabled As Boolean
        Get
            Return m_IsFoodBasketAnalysesEnabled AndAlso SecurityManager.HasAccess(20126, True)
        End Get
        Set(value As Boolean)
            m_IsFoodBasketAnalysesEnabled = value
        End Set
    End Property

#End Region
End Class
