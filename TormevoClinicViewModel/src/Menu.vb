' Drives the application's main menu: it exposes menu items and visibility flags for binding, and
' turns menu clicks into navigation, theme and setting changes. Other modules fill the custom,
' participant, vendor and static-permission menus by publishing events that the constructor
' subscribes to. Each handler stores what arrives and raises change notifications so that the
' computed visibility properties are read again. Clicks reach the command handlers, which mostly
' publish a NavigationManagerNavigateEvent carrying either a bare view name or a view name paired
' with a ready-built view model. Unload must run before the instance is dropped, because it
' removes every subscription the constructor added.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Events
Imports System.IO.Packaging
Imports System.Windows.Markup
Imports System.Windows.Xps.Packaging
Imports System.Windows.Input
Imports Tormevo.EventAggregator
Imports Tormevo.Clinic.ViewModel.ChangeLocation
Imports Tormevo.Clinic.ViewModel.Mail
Imports Tormevo.Clinic.ViewModel.DeceasedParticipants
Imports Tormevo.Clinic.ViewModel.Vendor
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Composite.Presentation.Events

Partial Public Class Menu
    Inherits ViewModelBase

#Region " Class Variables "
    ''' <summary>
    ''' Header text for the custom menu, replaced whenever an AddMenuEvent arrives.
    ''' </summary>
    Private m_CustomMenuHeader As String = String.Empty
    Private m_CustomMenuNavigationTarget As String = String.Empty
    ''' <summary>
    ''' Created lazily by CustomMenuItems, so read it through that property rather than directly.
    ''' </summary>
    Private m_CustomMenuItems As ObservableCollection(Of MenuItem)
    Private m_ParticipantServicesMenuItems As IList(Of NavMenuItem)
    ''' <summary>
    ''' Maps numeric menu keys to an enabled flag. It stays Nothing until the first
    ''' StaticMenuItemsUpdateEvent, and most getters read Nothing as "allowed".
    ''' </summary>
    Private m_StaticMenuItems As Dictionary(Of Integer, Boolean)
    Private m_ColorSchemes As IList(Of ColorSchemeVM)
    Private m_VendorServicesMenuItems As IList(Of NavMenuItem)
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Handlers run on the UI thread because they change collections and properties that are bound
    ''' to controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' subscribe to events  
        EventService.GetEvent(Of AddMenuEvent).Subscribe(AddressOf OnAddMenu, ThreadOption.UIThread)
        EventService.GetEvent(Of AddSubmenuEvent).Subscribe(AddressOf OnAddSubMenu, ThreadOption.UIThread)
        EventService.GetEvent(Of ParticipantServicesUpdateMenuEvent).Subscribe(AddressOf OnParticipantServicesUpdateMenu, ThreadOption.UIThread)
        EventService.GetEvent(Of IsMeasurementStandardChangeEvent).Subscribe(AddressOf OnMeasurementStandardChange, ThreadOption.UIThread)
        EventService.GetEvent(Of VendorServicesUpdateMenuEvent).Subscribe(AddressOf OnVendorServicesUpdateMenu, ThreadOption.UIThread)
        EventService.GetEvent(Of StaticMenuItemsUpdateEvent).Subscribe(AddressOf OnStaticMenuItemsAccessibilityUpdate, ThreadOption.UIThread)
        EventService.GetEvent(Of PendingListLinkVisiableEvent).Subscribe(AddressOf OnPendingListLinkVisiableUpdate, ThreadOption.UIThread)

        'Help link
        Me.HelpLink = Help.Index

    End Sub

#End Region

#Region " Overrides "
    ''' <summary>
    ''' Each Subscribe in the constructor is paired with an Unsubscribe here, so a new subscription
    ''' added there needs a matching line here; after Unload the menu no longer reacts to these
    ''' events.
    ''' </summary>
    Public Overrides Sub Unload()
        MyBase.Unload()

        'unsubscribe from all events
        EventService.GetEvent(Of AddMenuEvent).Unsubscribe(AddressOf OnAddMenu)
        EventService.GetEvent(Of AddSubmenuEvent).Unsubscribe(AddressOf OnAddSubMenu)
        EventService.GetEvent(Of ParticipantServicesUpdateMenuEvent).Unsubscribe(AddressOf OnParticipantServicesUpdateMenu)
        EventService.GetEvent(Of IsMeasurementStandardChangeEvent).Unsubscribe(AddressOf OnMeasurementStandardChange)
        EventService.GetEvent(Of VendorServicesUpdateMenuEvent).Unsubscribe(AddressOf OnVendorServicesUpdateMenu)
        EventService.GetEvent(Of StaticMenuItemsUpdateEvent).Unsubscribe(AddressOf OnStaticMenuItemsAccessibilityUpdate)
        EventService.GetEvent(Of PendingListLinkVisiableEvent).Unsubscribe(AddressOf OnPendingListLinkVisiableUpdate)
    End Sub
#End Region

#Region " Bindable Properties "
    Public Property CustomMenuHeader() As String
        Get
            Return m_CustomMenuHeader
        End Get
        Set(ByVal value As String)
            m_CustomMenuHeader = value
            RaisePropertyChanged("CustomMenuHeader")
        End Set
    End Property

    Public Property CustomMenuNavigationTarget() As String
        Get
            Return m_CustomMenuNavigationTarget
        End Get
        Set(ByVal value As String)
            m_CustomMenuNavigationTarget = value
            RaisePropertyChanged("CustomMenuNavigationTarget")
        End Set
    End Property
    ''' <summary>
    ''' Computed from the collection and never set, so any code that changes CustomMenuItems has to
    ''' raise this name itself, as OnAddMenu and OnAddSubMenu do.
    ''' </summary>
    Public ReadOnly Property CustomMenuVisibility() As Boolean
        Get
            Return CustomMenuItems.Any
        End Get
    End Property

    Public ReadOnly Property CustomMenuItems() As ObservableCollection(Of MenuItem)
        Get
            ' Lazy creation means callers such as CustomMenuVisibility never see Nothing; an empty
            ' collection hides the custom menu.
            If m_CustomMenuItems Is Nothing Then
                m_CustomMenuItems = New ObservableCollection(Of MenuItem)
            End If
            Return m_CustomMenuItems
        End Get
    End Property

    ''' <summary>
    ''' The setter is private, so the list can only be replaced through
    ''' OnParticipantServicesUpdateMenu.
    ''' </summary>
    Public Property ParticipantServicesMenuItems() As IList(Of NavMenuItem)
        Get
            Return m_ParticipantServicesMenuItems
        End Get
        Private Set(ByVal value As IList(Of NavMenuItem))
            m_ParticipantServicesMenuItems = value
            RaisePropertyChanged("ParticipantServicesMenuItems")
        End Set
    End Property


    Public Property VendorServicesMenuItems() As IList(Of NavMenuItem)
        Get
            Return m_VendorServicesMenuItems
        End Get
        Set(ByVal value As IList(Of NavMenuItem))
            m_VendorServicesMenuItems = value
            RaisePropertyChanged("VendorServicesMenuItems")
        End Set
    End Property


    Public Property StaticMenuItems() As Dictionary(Of Integer, Boolean)
        Get
            Return m_StaticMenuItems
        End Get
        Set(ByVal value As Dictionary(Of Integer, Boolean))
            m_StaticMenuItems = value
            ' Raises change notifications for every property computed from the dictionary, so
            ' bindings read them again. IsFamilyServicesVisible and IsVendorServicesVisible are
            ' left out because they depend on other lists.
            RaisePropertyChanged("StaticMenuItems", "StaffEventMasterCalendarVisible", "IsPendingListLinkVisiable", "IsDisconnectClinicAllowed", "IsForceCheckInAllowed", "IsRegionalAreasVisible")
        End Set
    End Property

    Public ReadOnly Property IsDisconnectClinicAllowed As Boolean
        Get
            ' With no dictionary yet the action is allowed. Otherwise entry 70004 must be True and
            ' the client must not be a hub client. For example, {70004: True} on a hub client
            ' gives False. Once a dictionary is set it has to contain key 70004, because Item
            ' throws KeyNotFoundException for a missing key.
            Return StaticMenuItems Is Nothing OrElse (StaticMenuItems.Item(70004) AndAlso Not DataSyncMain.IsHubClient)
        End Get
    End Property

    Public ReadOnly Property IsForceCheckInAllowed As Boolean
        Get
            ' Same pattern as IsDisconnectClinicAllowed, using entry 70024: True when no
            ' dictionary has arrived yet, otherwise the entry must be True and the client must not
            ' be a hub client.
            Return StaticMenuItems Is Nothing OrElse (StaticMenuItems.Item(70024) AndAlso Not DataSyncMain.IsHubClient)
        End Get
    End Property
    
    Public ReadOnly Property IsFamilyServicesVisible As Boolean
        Get
            ' A Nothing list and an empty list both hide the menu, so publishing an empty list is
            ' enough to clear it.
            Return If(ParticipantServicesMenuItems IsNot Nothing, ParticipantServicesMenuItems.Count > 0, False)
        End Get
    End Property
    

    Public ReadOnly Property IsRegionalAreasVisible As Boolean
        Get
            ' The configuration flag is required in every case. The permission entry 60098 is
            ' checked only once a dictionary exists, so with UseRegionalArea on and no dictionary
            ' the item shows.
            Return SystemConfiguration.Current.UseRegionalArea AndAlso (StaticMenuItems Is Nothing OrElse StaticMenuItems.Item(60098))
        End Get
    End Property

    Public ReadOnly Property RegionalAreaName() As String
        Get
            Return "Ma_intain " + SystemConfiguration.Current.RegionalAreaName
        End Get
    End Property

    Public ReadOnly Property IsVendorServicesVisible As Boolean
        Get
            Return If(VendorServicesMenuItems IsNot Nothing, VendorServicesMenuItems.Count > 0, False)
        End Get
    End Property

    Private Property m_CheckHeaderVisibility As Boolean

    ''' <summary>
    ''' Its value carries no state of its own: OnStaticMenuItemsAccessibilityUpdate flips it on each
    ''' new dictionary, so every flip raises a change notification for bindings to react to.
    ''' </summary>
    Public Property CheckHeaderVisibility As Boolean
        Get
            Return m_CheckHeaderVisibility
        End Get
        Set(value As Boolean)
            m_CheckHeaderVisibility = value
            RaisePropertyChanged("CheckHeaderVisibility")
        End Set
    End Property


    Public ReadOnly Property StaffEventMasterCalendarVisible As Boolean
        Get
            ' For Vendor or Region location contexts, visibility comes from entry 30038. All other
            ' contexts return False without reading the dictionary.
            If AppUser.LocationContext = LocationContext.Vendor OrElse AppUser.LocationContext = LocationContext.Region Then
                Return StaticMenuItems.Item(30038)
            End If
            Return False
        End Get

    End Property


    Public ReadOnly Property IsPendingListLinkVisiable As Boolean
        Get


            ' All three conditions must hold: the clinic is open, the pending list is enabled in
            ' configuration, and a dictionary exists whose entry 30017 is True. If any one fails,
            ' the result is False.
            If Not IsClinicClosed Then


                If SystemConfiguration.Current.EnablePendingList Then
                    If StaticMenuItems IsNot Nothing Then
                        Return StaticMenuItems.Item(30017)
                    End If
                End If
            End If

            Return False
        End Get
    End Property


    Public ReadOnly Property IsClinicClosed As Boolean
        Get
            ' True only for a selected clinic location marked inactive. Returning Nothing from a
            ' Boolean property yields False, so a missing location counts as open.
            If AppUser.SelectedClinicLocation IsNot Nothing AndAlso AppUser.SelectedClinicLocation.IsInactive Then
                Return True
            End If

            Return Nothing
        End Get
    End Property

    Public Property ColorSchemes() As IList(Of ColorSchemeVM)
        Get
            ' Loaded on first read and cached. Assigning through the setter replaces the cache and
            ' notifies bindings.
            If m_ColorSchemes Is Nothing Then
                m_ColorSchemes = ColorSchemeVM.LoadSchemes
            End If
            Return m_ColorSchemes
        End Get
        Set(ByVal value As IList(Of ColorSchemeVM))
            m_ColorSchemes = value
            RaisePropertyChanged("ColorSchemes")
        End Set
    End Property

#End Region

#Region " Event Handlers "
    Private Sub OnAddMenu(ByVal e As AddMenuEventArgs)
        ' Clearing before setting the header means each AddMenuEvent starts a new custom menu;
        ' submenu items added later through AddSubmenuEvent attach to this header.
        CustomMenuItems.Clear()
        CustomMenuHeader = e.Header
        CustomMenuNavigationTarget = e.NavigationTarget
        ' CustomMenuVisibility is computed, so it must be named here for the menu to appear or
        ' disappear when the items change.
        RaisePropertyChanged("CustomMenuHeader", "CustomMenuNavigationTarget", "CustomMenuItems", "CustomMenuVisibility")
    End Sub

    Private Sub OnAddSubMenu(ByVal e As AddMenuEventArgs)
        Dim item As New MenuItem()
        item.Header = e.Header
        ' Each submenu item routes through NavigateCommand with its target as the parameter, so
        ' clicking it reaches OnNavigate like any other navigation string.
        item.Command = NavigateCommand
        item.CommandParameter = e.NavigationTarget
        CustomMenuItems.Add(item)
        RaisePropertyChanged("CustomMenuItems", "CustomMenuVisibility")
    End Sub

    Private Sub OnParticipantServicesUpdateMenu(ByVal navMenuItems As IList(Of NavMenuItem))
        ' The comparison is by reference. Publishing the same list instance again does nothing,
        ' while a new list with identical contents still replaces the old one and notifies
        ' bindings.
        If m_ParticipantServicesMenuItems IsNot navMenuItems Then
            ParticipantServicesMenuItems = navMenuItems
            'in case the menu was initially set, then cleared, make sure the menu hides
            RaisePropertyChanged("IsFamilyServicesVisible")
        End If
    End Sub

    Private Sub OnVendorServicesUpdateMenu(ByVal navMenuItems As IList(Of NavMenuItem))
        ' Same reference check as the participant handler, followed by a refresh of the computed
        ' IsVendorServicesVisible.
        If m_VendorServicesMenuItems IsNot navMenuItems Then
            VendorServicesMenuItems = navMenuItems
            RaisePropertyChanged("IsVendorServicesVisible")
        End If
    End Sub

    Private Sub OnStaticMenuItemsAccessibilityUpdate(ByVal navMenuItems As Dictionary(Of Integer, Boolean))
        ' Only a different dictionary instance triggers the update. The StaticMenuItems setter
        ' then refreshes every dependent permission property, and flipping CheckHeaderVisibility
        ' (false to true on the first update, back to false on the second) signals the change once
        ' more.
        If m_StaticMenuItems IsNot navMenuItems Then
            StaticMenuItems = navMenuItems
            CheckHeaderVisibility = Not m_CheckHeaderVisibility
        End If
    End Sub

    Private Sub OnPendingListLinkVisiableUpdate(ByVal VisibleStatus As Boolean)

        ' The payload is ignored; the getter recomputes visibility from clinic status,
        ' configuration and the permission dictionary.
        RaisePropertyChanged("IsPendingListLinkVisiable")
    End Sub


#End Region

#Region " Commands "

    Public ReadOnly Property NavigateCommand() As ICommand
        Get
            ' Created once and cached, so submenu items built by OnAddSubMenu all share the same
            ' command instance.
            If m_NavigateCommand Is Nothing Then
                m_NavigateCommand = New RelayCommand(AddressOf OnNavigate)
            End If
            Return m_NavigateCommand
        End Get
    End Property

    Public ReadOnly Property LogoutCommand() As ICommand
        Get
            ' A new command is built on every read, unlike NavigateCommand, which is cached.
            Return New RelayCommand(AddressOf OnLogout)
        End Get
    End Property

#End Region

#Region " Command Handlers "
    Private Sub OnNavigate(ByVal Payload As Object)

        ' Each matched case publishes its own payload and exits. Any string that matches no case
        ' falls through to the final Publish as a bare view name, so new simple pages need no case
        ' here.
        Select Case Payload.ToString()

            ' These targets return without navigating at all.
            Case "SampleContent1"
                Exit Sub


            Case "SampleContent2"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                         New NavMgrNavigationPayload() With {.View = "FederalFinancialreportSF425",
                         .ViewModel = New FederalFinancialreportSF425()})
                Exit Sub



            Case "StyleSamplePage"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                         New NavMgrNavigationPayload() With {.View = "StyleSamplePage",
                         .ViewModel = New StyleSamplePage()})
                Exit Sub


            Case "SampleContent3"
                ' Publishes a bare view name, which unlike the cases around it carries no view
                ' model.
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("MonitorBankDrawDownFunds")
                Exit Sub

            Case "SampleContent4"
                Exit Sub

            Case "CalendarTest"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                         New NavMgrNavigationPayload() With {.View = "CalendarTest",
                         .ViewModel = New CalendarTest()})
                Exit Sub

            Case "MasterCalendarExample"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                         New NavMgrNavigationPayload() With {.View = "MasterCalendarExample",
                         .ViewModel = New MasterCalendarExampleVM()})
                Exit Sub

            Case "BuildForecastModel"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload With {.View = "BuildForecastModel",
                    .ViewModel = New BuildForecastModel(New ForecastModel(Tormevo.Model.AppUser.GetStateAgencyID()))})
                Exit Sub

            Case "VendorTrainingMasterCalendar"

                Dim context = VendorCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.DeafultVendorTrainingEventsTaskContext)
                ' The view model takes the initial context built by
                ' GetDefaultVendorCalendarInitialContext, which depends on the vendor that is
                ' current at this moment.
                Dim viewmodel = New VendorTrainingMasterCalendarVM(GetDefaultVendorCalendarInitialContext())
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "VendorTrainingMasterCalendar",
                          .ViewModel = viewmodel})

                ' Published after navigation, with Nothing as the vendor.
                EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(Nothing)
                Exit Sub

            Case "VendorTrainingEventDetails"
                ' ID -1 and today's date set up a new meeting, which is handed to VendorShell
                ' instead of being published here.
                Dim newmeeting = New Meeting With {.ID = -1, .StartTime = TormevoDate.Today.Date, .DoNotShowVendorHeader = True}

                VendorShell.RedirectToVendorTrainingEventDetails(newmeeting)
                Exit Sub

            Case "VendorTrainingHistory"
                Dim vendorTrainingHistory As New VendorTrainingHistory() With {.DoNotShowVendorHeader = True}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "VendorTrainingHistory",
                          .ViewModel = vendorTrainingHistory})
                Exit Sub

            Case "VendorTrainingCompliance"
                Dim vendorTrainingCompliance As New VendorTrainingCompliance() With {.DoNotShowVendorHeader = True}
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "VendorTrainingCompliance",
                          .ViewModel = vendorTrainingCompliance})
                Exit Sub

            Case "CaseloadRestrictionManagement"
                ' Both wait-list cases use the same WaitListManagement view and differ only in the
                ' list type passed to the view model.
                Dim caseloadRestrictionManagement As New WaitListManagement(WaitListManagement.WaitListType.CaseloadRestriction)
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "WaitListManagement",
                          .ViewModel = caseloadRestrictionManagement})
                Exit Sub

            Case "WaitListManagement"
                Dim waitingListManagement As New WaitListManagement(WaitListManagement.WaitListType.WaitingList)
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "WaitListManagement",
                          .ViewModel = waitingListManagement})
                Exit Sub

            Case "ParticipantSanctionPayment"
                ' SanctionContext is shared, so it is set before the SanctionPayment is created.
                ' That way the context is already in place when the new view model exists, and the
                ' participant and vendor cases can share one view.
                SanctionPayment.SanctionContext = Sanction.SanctionType.Participant
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "SanctionPayment",
                          .ViewModel = New SanctionPayment()})
                Exit Sub


            Case "VendorSanctionPayment"
                SanctionPayment.SanctionContext = Sanction.SanctionType.Vendor
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "SanctionPayment",
                          .ViewModel = New SanctionPayment()})
                Exit Sub


            Case "SelectClinicView"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "SelectClinicView",
                    .ViewModel = New SelectClinicVM("FromAdminChangeLocation")})
                Exit Sub


            Case "FamilyReportsMainMenu"
                ' Every report case opens the same ReportsMainMenu view and differs only in the
                ' category passed to the view model.
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                 New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                 .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Participant)})
                Exit Sub
            Case "VendorReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                    .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Vendor)})
                Exit Sub
            Case "ApppointmentReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                    .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Appointment)})
                Exit Sub
            Case "FoodReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                    .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Food)})
                Exit Sub

            Case "FinanceReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                    .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Finance)})
                Exit Sub

            Case "OperationsReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                    .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Operations)})
                Exit Sub

            Case "AdministrationReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                 New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                 .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Administration)})
                Exit Sub

            Case "SystemReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                 New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                 .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Administration)})
                Exit Sub

            Case "SystemTasksReportsMainMenu"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                 New NavMgrNavigationPayload() With {.View = "ReportsMainMenu",
                 .ViewModel = New ReportsMainMenu(ReportsMainMenu.ReportCategoryEnum.Administration)})
                Exit Sub

            ' The pages whose view models are made for the clinic, agency or month at hand.
            Case "AppointmentSlotTemplateManagement"
                ' Without a current clinic or configuration, the template type falls back to
                ' NumberBased. ResourceBased is chosen only when the configuration exists and
                ' UsesResourceBasedTemplates is True.
                Dim Configuration = If(Model.Clinic.Current Is Nothing, Nothing, Model.Clinic.Current.Configuration)
                Dim TemplateOption = If(Configuration IsNot Nothing AndAlso Configuration.UsesResourceBasedTemplates, Tormevo.Model.AppointmentModule.TemplateType.ResourceBased, Tormevo.Model.AppointmentModule.TemplateType.NumberBased)
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "AppointmentSlotTemplateManagement", .ViewModel = New AppointmentSlotTemplateManagement(TemplateOption)})
                Exit Sub

            Case "CompareForecastModel"
                ' All forecast models for the user's state agency are loaded up front and passed
                ' to the comparison view model.
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "CompareForecastModel", .ViewModel = New CompareForecastModel(ForecastModel.GetAllForecastModels(Tormevo.Model.AppUser.GetStateAgencyID()))})
                Exit Sub

            Case "EBTMonthEndClose"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "EBTMonthEndClose", .ViewModel = New EBTMonthEndClose(ManageMonthEndClosing.NextMonthToClose())})
                Exit Sub

            Case "YearEndClosing"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "YearEndClosing", .ViewModel = New YearEndClosing(FiscalYear.GetCurrent(YearTypeEnum.FFY))})
                Exit Sub

            Case "AppUserSearch"
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
                    New NavMgrNavigationPayload() With {.View = "AppUserSearch", .ViewModel = New AppUserSearch() With {.SearchMode = AppUserSearchMode.ManageUser}})
                Exit Sub


        End Select

        ' Reached only when no case matched; the string itself is the view name.
        EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(Payload.ToString())

    End Sub

    ''' <summary>
    ''' Evaluated once when the instance is constructed and not recomputed afterwards.
    ''' </summary>
    Public Property ExternalNavLink As Uri = WrapperHelper.GetOfflineHelpServerURI("WIC_Overview.htm")

   
    ''' <summary>
    ''' Builds the calendar context used by the vendor training master calendar: a default search
    ''' engine, month-long criteria and a filter.
    ''' </summary>
    Private Function GetDefaultVendorCalendarInitialContext() As VendorCalendarTaskContext
        Dim context = New VendorCalendarTaskContext

        ' The search type selects the default vendor training event search.
        context.SearchEngine = New VendorTrainingCalendarSearchEngine With {.CalendarSearchType = VendorTrainingMasterCalendarSearchType.DefaultVendorTrainingEventSearch}

        ' With no current vendor the calendar shows one generic training group. Otherwise the
        ' single group is that vendor, typed as a vendor group. Both ranges start on day 1 of
        ' the current TormevoDate month, e.g. a date of 15 March gives a StartDate of 1
        ' March.
        If IsNothing(VendorShell.CurrentVendor) Then
            context.SearchCriteria = New MasterCalendarSearchCriteria() With {
                .StartDate = New Date(TormevoDate.Year, TormevoDate.Month, 1),
                .EndDate = TormevoDate.GetLastDayOfMonth,
                .Groups = New ThreadSafeObservableCollection(Of CalendarGroup)({New CalendarGroup() With {.Name = "Vendor Training Events", .Description = ""}}.ToList)
                }
        Else
            context.SearchCriteria = New MasterCalendarSearchCriteria() With {
                .StartDate = New Date(TormevoDate.Year, TormevoDate.Month, 1),
                .EndDate = TormevoDate.GetLastDayOfMonth,
                .Groups = New ThreadSafeObservableCollection(Of CalendarGroup)({New CalendarGroup() With {.ID = VendorShell.CurrentVendor.ID, .Name = VendorShell.CurrentVendor.Name, .Description = VendorShell.CurrentVendor.Name, .GroupType = CalendarGroupType.Vendor}}.ToList)
                }

        End If

        ' AllItemsSelectedByDefault is set so that all available-time-slot event subtypes start
        ' out selected in the filter.
        Dim filter = New MasterCalendarFilter
        filter.FilterByAvailableTimeSlotEventSubType.AllItemsSelectedByDefault = True
        context.Filter = filter


        Return context
    End Function


    Public ReadOnly Property ParticipantServicesNavigateCommand() As ICommand
        Get
            If m_ParticipantServicesNavigateCommand Is Nothing Then
                m_ParticipantServicesNavigateCommand = New RelayCommand(AddressOf OnParticipantServicesNavigate)
            End If
            Return m_ParticipantServicesNavigateCommand
        End Get
    End Property
    
    Private Sub OnParticipantServicesNavigate(ByVal param As Object)
        ' A Nothing parameter gives a Nothing menu item and nothing is published. Only the item's
        ' View string is sent, and only when it is not blank.
        Dim menuItem = CType(param, NavMenuItem)
        If menuItem IsNot Nothing Then
            If (Not String.IsNullOrWhiteSpace(menuItem.View)) Then
                EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(menuItem.View)
            End If
        End If
    End Sub

    Public ReadOnly Property VendorServicesNavigateCommand() As ICommand
        Get
            If m_VendorServicesNavigateCommand Is Nothing Then
                m_VendorServicesNavigateCommand = New RelayCommand(AddressOf OnVendorServicesNavigate)
            End If
            Return m_VendorServicesNavigateCommand
        End Get
    End Property


    Private Sub OnVendorServicesNavigate(ByVal param As Object)
        ' The parameter's text is published as a view name on the vendor services event; blank
        ' text publishes nothing.
        If (Not String.IsNullOrWhiteSpace(param.ToString())) Then
            EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(param.ToString())
        End If
    End Sub


    Public ReadOnly Property VendorCommunicationTemplatesNavigateCommand() As ICommand
        Get
            If m_VendorCommunicationTemplatesNavigateCommand Is Nothing Then
                m_VendorCommunicationTemplatesNavigateCommand = New RelayCommand(AddressOf OnVendorCommunicationTemplatesNavigate)
            End If
            Return m_VendorCommunicationTemplatesNavigateCommand
        End Get
    End Property

    Private Sub OnVendorCommunicationTemplatesNavigate(ByVal param As Object)
        ' Publishes the same event as OnVendorServicesNavigate, so template pages reach the vendor
        ' services area by name.
        If (Not String.IsNullOrWhiteSpace(param.ToString())) Then
            EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(param.ToString())
        End If
    End Sub


    Public ReadOnly Property ManageVendorAssessmentQuestionNavigateCommand() As ICommand
        Get
            If m_ManageVendorAssessmentQuestionNavigateCommand Is Nothing Then
                m_ManageVendorAssessmentQuestionNavigateCommand = New RelayCommand(AddressOf OnManageVendorAssessmentQuestionNavigate)
            End If
            Return m_ManageVendorAssessmentQuestionNavigateCommand
        End Get
    End Property


    Private Sub OnManageVendorAssessmentQuestionNavigate(ByVal param As Object)
        ' The parameter only has to be non-blank; its text is not used, because the payload is
        ' always ManageAssessmentQuestions with the Vendor question type.
        If (Not String.IsNullOrWhiteSpace(param.ToString())) Then
            Dim manageAssessmentQuestions As New ManageAssessmentQuestions(AssessmentQuestionTypeEnum.Vendor)
            EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(
                          New NavMgrNavigationPayload() With {.View = "ManageAssessmentQuestions",
                          .ViewModel = manageAssessmentQuestions})
        End If
    End Sub

    Public ReadOnly Property LoadColorScheme() As ICommand
        Get
            Return New RelayCommand(AddressOf OnLoadColorScheme)
        End Get
    End Property

    Private Sub OnLoadColorScheme(ByVal SchemeName As Object)

        ' Scheme names that are not recognised fall back to the default color scheme, so the theme
        ' is always set to one of the three resource dictionaries.
        Select Case SchemeName.ToString
            Case "DefaultScheme"
                TemplateHelper.ApplyTemplate("/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/DefaultColorScheme.xaml")
            Case "BlueScheme"
                TemplateHelper.ApplyTemplate("/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/BlueColorScheme.xaml")
            Case "508Scheme"
                TemplateHelper.ApplyTemplate("/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/508CompliantScheme.xaml")
            Case Else
                TemplateHelper.ApplyTemplate("/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/DefaultColorScheme.xaml")
        End Select
    End Sub

    Private Sub OnLogout(ByVal param As Object)

        ' Navigation to the login view is published before the logging-in event carrying False.
        EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
          New NavMgrNavigationPayload() With {.View = "LoginView"})

        EventService.GetEvent(Of UserLogingInEvent).Publish(False)
    End Sub

    Public ReadOnly Property SetIsMeasurementStandard() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSetIsMeasurementStandard)
        End Get
    End Property

    Private Sub OnSetIsMeasurementStandard(ByVal Value As Object)
        ' The parameter is converted with CType, so it must convert to Boolean under Visual Basic
        ' conversion rules.
        IsMeasurementStandard = CType(Value, Boolean)
    End Sub

    Public ReadOnly Property SetDisplayToolTipOnKeyboardFocus() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSetDisplayToolTipOnKeyboardFocus)
        End Get
    End Property

    Private Sub OnSetDisplayToolTipOnKeyboardFocus(ByVal Value As Object)
        ' Writes straight to the shared user settings instance, so the change is not limited to
        ' this view model.
        UserSettings.Instance.DisplayToolTipOnKeyboardFocus = CType(Value, Boolean)
    End Sub

    Private Sub OnMeasurementStandardChange(a As Boolean)
        ' The event's value is ignored; raising the name makes bindings read IsMeasurementStandard
        ' again.
        RaisePropertyChanged("IsMeasurementStandard")
    End Sub

#End Region

End Class
