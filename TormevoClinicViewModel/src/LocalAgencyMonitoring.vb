' Drives a page for scheduling the monitoring of local agencies' clinics. For a fiscal year it
' lists the agencies with self or on-site monitorings; for a chosen agency it lists that agency's
' clinic monitoring rows; for a chosen clinic it exposes the schedule dates and times for editing.
' Selection flows downward through handlers the constructor wires: setting SelectedFiscalYear
' rebuilds the agency lists and refreshes the rows, SelectedLocalAgency rebuilds the rows, and
' SelectedClinic loads the clinic's times and points m_ClinicMonitor at its model. Edits write
' straight into the selected clinic's objects and mark PageIsDirty, and the ISavable pair Validate
' and Save check and store that one record. Unload has to run to drop the event aggregator
' subscriptions taken in the constructor.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports Tormevo.Model
Imports Tormevo.Web.BusinessLogic
Imports Microsoft.Practices.Composite.Presentation.Events


Partial Public Class LocalAgencyMonitoring
    Inherits ViewModelBase
    Implements ISavable

#Region "Member Variables"
    Private m_MonitoringToScan As Tormevo.Model.ClinicMonitoring = New Tormevo.Model.ClinicMonitoring
    Private m_ClinicMonitoring As List(Of Tormevo.Model.ClinicMonitoring) = New List(Of Tormevo.Model.ClinicMonitoring)
    ''' <summary>
    ''' Target of the range and time setters. OnSelectedClinicChanged replaces it with the selected
    ''' clinic's model, so those setters write into that clinic's record. Until a clinic is chosen,
    ''' they write into this fresh, unsaved object.
    ''' </summary>
    Private m_ClinicMonitor As Tormevo.Model.ClinicMonitoring = New Tormevo.Model.ClinicMonitoring
    Private m_ClinicMonitoringHistory As List(Of Tormevo.Model.ClinicMonitoring) = New List(Of Tormevo.Model.ClinicMonitoring)
    Private m_ClinicMonitorHistory As Tormevo.Model.ClinicMonitoring = New Tormevo.Model.ClinicMonitoring
    Private m_ClinicStaff As List(Of ClinicStaff) = New List(Of ClinicStaff)
    Private m_EmployeeList As List(Of EmployeeList) = New List(Of EmployeeList)
    ''' <summary>
    ''' The ObservableCollection constructor copies the items m_EmployeeList holds at construction,
    ''' which is none. Items added to the list later don't appear here.
    ''' </summary>
    Private m_Employees As New ObservableCollection(Of Object)(m_EmployeeList)
    Private m_FunctionalAreaList As List(Of MonitoringFunctionalArea) = New List(Of MonitoringFunctionalArea)
    Private m_FunctionalAreaMonitorList As ObservableCollection(Of FunctionalAreas) = New ObservableCollection(Of FunctionalAreas)
    Private m_FunctionalAreaMonitoredList As ObservableCollection(Of FunctionalAreas) = New ObservableCollection(Of FunctionalAreas)
    Private m_SWOTPopup As LocalAgencyMonitoringSWOT = New LocalAgencyMonitoringSWOT
    Private m_MonitoringTeam As ObservableCollection(Of AppUser) = New ObservableCollection(Of AppUser)
    Private m_SelectedEmployees As ObservableCollection(Of EmployeeList) = New ObservableCollection(Of EmployeeList)
    Private m_SelectedContacts As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
    Private m_MonitorEmployeeList As ObservableCollection(Of EmployeeList) = New ObservableCollection(Of EmployeeList)
    Private m_MonitorContactList As ObservableCollection(Of EmployeeList) = New ObservableCollection(Of EmployeeList)
    Private m_MonitoringTeamList As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
    Private m_MonitoringContacts As ObservableCollection(Of AppUser) = New ObservableCollection(Of AppUser)
    Private m_MonitoringContactList As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
    Private m_IsSchedule As Boolean
    Private m_IsScheduleExpanded As Boolean
    Private m_IsResultsExpanded As Boolean
    Private m_LocalAgencyList As List(Of LocalAgency) = New List(Of LocalAgency)
    Private m_LocalAgencyMonitoringList As List(Of Tormevo.Model.LocalAgencyMonitoring) = New List(Of Tormevo.Model.LocalAgencyMonitoring)
    Private m_LocalAgencyMonitoringSchedule As LocalAgencyMonitoringSchedule
    Private m_LocalAgencyName As String
    Private m_LocalAgencyOnSiteList As ObservableCollection(Of LocalAgencyMonitoringList)
    Private m_LocalAgencySelfList As ObservableCollection(Of LocalAgencyMonitoringList)
    Private m_MonitoringEndRange As Date
    Private m_MonitoringStartRange As Date
    Private m_MonitoringTasks As List(Of ClinicMonitoringTask) = New List(Of ClinicMonitoringTask)
    Private m_MonitoringTaskList As ObservableCollection(Of MonitoringTasks) = New ObservableCollection(Of MonitoringTasks)
    Private m_MonitoringTasksPopupTitle As String
    Private m_MonitoringTeamVM As UpdateAppointmentType
    Private m_MonitoringToDoListVM As UpdateAppointmentType
    Private m_OnSiteLocalAgencies As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
    Private m_OnSiteClinicPercent As String
    Private m_OnSitePercent As String
    Private m_PercentColor As System.Windows.Media.SolidColorBrush
    Private m_PercentToolTip As String
    Private prntDialog As System.Windows.Controls.PrintDialog = New System.Windows.Controls.PrintDialog
    ''' <summary>
    ''' The clinic row being edited. The schedule date and time properties, the SWOT command,
    ''' Validate and Save all read through it.
    ''' </summary>
    Private m_SelectedClinicMonitoring As ClinicMonitoring
    Private m_SelectedFiscalYear As Integer
    Private m_SelectedFunctionalArea As FunctionalAreas
    ''' <summary>
    ''' Shared by the self and on-site lists. Whichever of those two setters ran last decides its
    ''' value.
    ''' </summary>
    Private m_SelectedLocalAgency As LocalAgencyMonitoringList
    Private m_SelectedOnSiteAgency As LocalAgencyMonitoringList
    Private m_SelectedMonitoringTask As MonitoringTasks
    ''' <summary>
    ''' The Scheduled pair mirrors the row's MonitoringStartTime and MonitoringEndTime. The pair
    ''' below mirrors ScheduledStartTime and ScheduledEndTime on the row's model, reached through
    ''' m_ClinicMonitor.
    ''' </summary>
    Private m_SelectedScheduledEndTime As TimeSpan?
    Private m_SelectedScheduledStartTime As TimeSpan?
    Private m_SelectedSelfAgency As LocalAgencyMonitoringList
    Private m_SelectedStartTime As TimeSpan?
    Private m_SelectedEndTime As TimeSpan?
    Private m_GroupedClinicMonitoring As ObservableCollection(Of ClinicMonitoring) = New ObservableCollection(Of ClinicMonitoring)
    Private m_GroupedMonitoringTasks As ObservableCollection(Of MonitoringTasks) = New ObservableCollection(Of MonitoringTasks)
    Private m_LAMonitoringTypeChangeIsAllowed As Boolean = True
    ''' <summary>
    ''' Set to True whenever a clinic is applied by SelectedClinic. Reading SelectedScheduledEndTime
    ''' sets it back to False.
    ''' </summary>
    Private m_isClinicChange As Boolean
    Private m_ResultsSelected As Boolean = False
#End Region

#Region "Events"
    ''' <summary>
    ''' Each event is raised by its matching Selected… setter, after the property-change
    ''' notification. The constructor hooks the agency, fiscal year and functional area events to
    ''' this class's loaders.
    ''' </summary>
    Public Event SelectedLocalAgencyChanged As SelectedLocalAgencyChangedEventHandler
    Public Event SelectedFunctionalAreaChanged As SelectedFunctionalAreaChangedEventHandler
    Public Event SelectedFiscalYearChanged As SelectedFiscalYearChangedEventHandler
    Public Event SelectedMonitoringTaskChanged As SelectedMonitoringTaskChangedEventHandler
#End Region

#Region "Properties"
    ''' <summary>
    ''' These are auto-implemented properties. They don't share storage with the m_ fields of
    ''' similar names.
    ''' </summary>
    Public Property ClinicMonitoring() As List(Of Tormevo.Model.ClinicMonitoring)
    Public Property ClinicStaff() As List(Of ClinicStaff)
    Public Property EmployeeList() As List(Of EmployeeList)
    Public Property IsResultsExpanded() As Boolean
        Get
            Return m_IsResultsExpanded
        End Get
        Set(value As Boolean)
            m_IsResultsExpanded = value

            RaisePropertyChanged("IsResultsExpanded")

        End Set
    End Property
    Public Property IsScheduleExpanded() As Boolean
        Get
            Return m_IsScheduleExpanded
        End Get
        Set(value As Boolean)
            m_IsScheduleExpanded = value

            RaisePropertyChanged("IsScheduleExpanded")

        End Set
    End Property
    Public Property IsSchedule() As Boolean
        Get
            Return m_IsSchedule
        End Get
        Set(ByVal value As Boolean)
            m_IsSchedule = value

            RaisePropertyChanged("IsSchedule")

        End Set
    End Property
    Public Property LocalAgencyMonitoringSchedule() As LocalAgencyMonitoringSchedule
        Get
            Return m_LocalAgencyMonitoringSchedule
        End Get
        Set(value As LocalAgencyMonitoringSchedule)
            m_LocalAgencyMonitoringSchedule = value
        End Set
    End Property
    Public Property LocalAgencySelfList() As ObservableCollection(Of LocalAgencyMonitoringList)
        Get
            Return m_LocalAgencySelfList
        End Get
        Set(ByVal value As ObservableCollection(Of LocalAgencyMonitoringList))
            m_LocalAgencySelfList = value

            RaisePropertyChanged("LocalAgencySelfList")

        End Set
    End Property
    Public Property LocalAgencyOnSiteList() As ObservableCollection(Of LocalAgencyMonitoringList)
        Get
            Return m_LocalAgencyOnSiteList
        End Get
        Set(ByVal value As ObservableCollection(Of LocalAgencyMonitoringList))
            m_LocalAgencyOnSiteList = value

            RaisePropertyChanged("LocalAgencyOnSiteList")

        End Set
    End Property
    Public Property LocalAgencyMonitoringList() As List(Of Tormevo.Model.LocalAgencyMonitoring)
        Get
            Return m_LocalAgencyMonitoringList
        End Get
        Set(ByVal value As List(Of Tormevo.Model.LocalAgencyMonitoring))
            m_LocalAgencyMonitoringList = value

            RaisePropertyChanged("LocalAgencyMonitoringList")

        End Set
    End Property
    Public Property LocalAgencyName() As String
        Get
            Return m_LocalAgencyName
        End Get
        Set(ByVal value As String)
            m_LocalAgencyName = value

            RaisePropertyChanged("LocalAgencyName")

        End Set
    End Property
    Public Property LocalAgencyList() As List(Of LocalAgency)
        Get
            Return m_LocalAgencyList
        End Get
        Set(ByVal value As List(Of LocalAgency))
            m_LocalAgencyList = value

            RaisePropertyChanged("LocalAgencyList")

        End Set
    End Property

    Public Property MonitoringTasksPopupTitle() As String
        Get
            Return m_MonitoringTasksPopupTitle
        End Get
        Set(value As String)
            m_MonitoringTasksPopupTitle = value

            RaisePropertyChanged("MonitoringTasksPopupTitle")
        End Set
    End Property
    Public Property MonitoringTasks() As List(Of ClinicMonitoringTask)
        Get
            Return m_MonitoringTasks
        End Get
        Set(value As List(Of ClinicMonitoringTask))
            m_MonitoringTasks = value

            RaisePropertyChanged("MonitoringTasks")
        End Set
    End Property
    Public Property MonitoringTaskList() As ObservableCollection(Of MonitoringTasks)
        Get
            Return m_MonitoringTaskList
        End Get
        Set(value As ObservableCollection(Of MonitoringTasks))
            m_MonitoringTaskList = value

            RaisePropertyChanged("MonitoringTaskList")

        End Set
    End Property
    Public Property MonitoringEndRange() As Date
        Get
            Return m_MonitoringEndRange
        End Get
        Set(value As Date)
            m_MonitoringEndRange = value
            ' Date.MinValue is the default of an unset Date, so a cleared picker stores Nothing on
            ' the model rather than year 1. For example, value = #1/1/0001# gives Nothing, while
            ' #3/4/2024# is stored as given.
            If (value > Date.MinValue) Then
                m_ClinicMonitor.MonitoringEndRange = value
            Else
                m_ClinicMonitor.MonitoringEndRange = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("MonitoringEndRange")

        End Set
    End Property
    Public Property MonitoringStartRange() As Date
        Get
            Return m_MonitoringStartRange
        End Get
        Set(value As Date)
            m_MonitoringStartRange = value
            ' Same rule as the end range: the default date clears the model's value. Either way
            ' the page is marked dirty.
            If (value > Date.MinValue) Then
                m_ClinicMonitor.MonitoringStartRange = value
            Else
                m_ClinicMonitor.MonitoringStartRange = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("MonitoringStartRange")
        End Set
    End Property
    Public Property MonitoringTeamVM() As UpdateAppointmentType
        Get
            Return m_MonitoringTeamVM
        End Get
        Set(ByVal value As UpdateAppointmentType)
            m_MonitoringTeamVM = value

            RaisePropertyChanged("MonitoringTeamVM")

        End Set
    End Property
    Public Property MonitoringToDoListVM() As UpdateAppointmentType
        Get
            Return m_MonitoringToDoListVM
        End Get
        Set(ByVal value As UpdateAppointmentType)
            m_MonitoringToDoListVM = value

            RaisePropertyChanged("MonitoringToDoListVM")

        End Set
    End Property
    Public Property OnSitePercent() As String
        Get
            Return m_OnSitePercent
        End Get
        Set(value As String)
            m_OnSitePercent = value

            RaisePropertyChanged("OnSitePercent")
        End Set
    End Property
    Public Property OnSiteClinicPercent() As String
        Get
            Return m_OnSiteClinicPercent
        End Get
        Set(value As String)
            m_OnSiteClinicPercent = value

            RaisePropertyChanged("OnSiteClinicPercent")
        End Set
    End Property
    Public Property OnSiteLocalAgencies() As ObservableCollection(Of Object)
        Get
            Return m_OnSiteLocalAgencies
        End Get
        Set(value As ObservableCollection(Of Object))
            m_OnSiteLocalAgencies = value

            RaisePropertyChanged("OnSiteLocalAgencies")
        End Set
    End Property
    Public Property PercentColor() As System.Windows.Media.SolidColorBrush
        Get
            Return m_PercentColor
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            m_PercentColor = value

            RaisePropertyChanged("PercentColor")
        End Set
    End Property
    Public Property PercentToolTip() As String
        Get
            Return m_PercentToolTip
        End Get
        Set(value As String)
            m_PercentToolTip = value

            RaisePropertyChanged("PercentToolTip")

        End Set
    End Property
    Public Property SelectedStartTime() As TimeSpan?
        Get
            Return m_SelectedStartTime
        End Get
        Set(value As TimeSpan?)
            ' Writes through m_ClinicMonitor, so the time lands on the selected clinic's model
            ' only after OnSelectedClinicChanged has pointed it there.
            If value.HasValue Then
                m_SelectedStartTime = value
                m_ClinicMonitor.ScheduledStartTime = value
            Else
                m_SelectedStartTime = Nothing
                m_ClinicMonitor.ScheduledStartTime = Nothing
            End If
            RaisePropertyChanged("SelectedStartTime")
            PageIsDirty = True
        End Set
    End Property
    Public Property SelectedEndTime() As TimeSpan?
        Get
            Return m_SelectedEndTime
        End Get
        Set(value As TimeSpan?)
            If value.HasValue Then
                m_SelectedEndTime = value
                m_ClinicMonitor.ScheduledEndTime = value
            Else
                m_SelectedEndTime = Nothing
                m_ClinicMonitor.ScheduledEndTime = Nothing
            End If
            RaisePropertyChanged("SelectedEndTime")
            PageIsDirty = True
        End Set
    End Property
    Public Property SelectedScheduledEndTime() As TimeSpan?
        Get
            ' Reading this property has a side effect: it clears the flag that SelectedClinic
            ' raises when a clinic is applied.
            m_isClinicChange = False

            Return m_SelectedScheduledEndTime

        End Get
        Set(Value As TimeSpan?)
            ' Assumes a clinic is selected, because m_SelectedClinicMonitoring is dereferenced
            ' without a check. Unlike the other time setters, this one leaves PageIsDirty as it
            ' is.
            If Value.HasValue Then
                m_SelectedScheduledEndTime = Value
                m_SelectedClinicMonitoring.MonitoringEndTime = Value
            Else
                m_SelectedScheduledEndTime = Nothing
                m_SelectedClinicMonitoring.MonitoringEndTime = Nothing
            End If

            ' Runs the one-day time check after every end-time edit and shows the summary at once.
            ' The start-time setter doesn't run it, so a start-time change is rechecked only here
            ' or in the full Validate.
            ValidateSelectedEndTime()
            UpdateValidationErrorSummary()

            RaisePropertyChanged("SelectedScheduledEndTime")

        End Set
    End Property
    Public Property ScheduledEndDate() As DateTime?
        Get
            ' Reads straight from the selected row, so a binding to it needs a clinic to be
            ' selected.
            Return m_SelectedClinicMonitoring.ScheduledEndDate
        End Get
        Set(value As DateTime?)
            m_SelectedClinicMonitoring.ScheduledEndDate = value
            PageIsDirty = True

            ' Checks only the end date. Because the start-date setter rechecks only the start, the
            ' end-before-start rule is re-evaluated here or in the full Validate.
            Validate("ScheduledEndDate")


            RaisePropertyChanged("ScheduledEndDate")
        End Set
    End Property
    Public Property SelectedScheduledStartTime() As TimeSpan?
        Get
            Return m_SelectedScheduledStartTime
        End Get
        Set(value As TimeSpan?)
            ' Writes the row's MonitoringStartTime. ValidateSelectedEndTime later compares against
            ' the cached field set here.
            If value.HasValue Then
                m_SelectedScheduledStartTime = value
                m_SelectedClinicMonitoring.MonitoringStartTime = value
            Else
                m_SelectedScheduledStartTime = Nothing
                m_SelectedClinicMonitoring.MonitoringStartTime = Nothing
            End If
            RaisePropertyChanged("SelectedScheduledStartTime")
        End Set
    End Property
    Public Property ScheduledStartDate() As DateTime?
        Get
            Return m_SelectedClinicMonitoring.ScheduledStartDate
        End Get
        Set(value As DateTime?)
            m_SelectedClinicMonitoring.ScheduledStartDate = value
            PageIsDirty = True

            Validate("ScheduledStartDate")

            RaisePropertyChanged("ScheduledStartDate")
        End Set
    End Property
    Public Property SelectedClinic() As ClinicMonitoring
        Get
            Return m_SelectedClinicMonitoring
        End Get
        Set(value As ClinicMonitoring)
            ' With unsaved changes the new clinic is applied only from the prompt's callback: when
            ' the user answers CancelDoNotSave, or when YesSave or OK saves the page. A save that
            ' fails validation leaves the page dirty and the selection on the current clinic.
            If PageIsDirty Then
                ' The prompt is asynchronous. Until the callback runs, m_SelectedClinicMonitoring
                ' still holds the previous clinic, and the lambda keeps the requested value.
                ShowMessageBox(StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessage, _
                                StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessageTitle, _
                                MessageBoxButton.YesNo, _
                                MessageBoxImage.Question, _
                                Sub(result As MessageBoxVM.ButtonPressed)
                                    If result = MessageBoxVM.ButtonPressed.YesSave OrElse result = MessageBoxVM.ButtonPressed.OK Then
                                        SavePage()
                                    End If
                                    ' After a save attempt, Not PageIsDirty means Save succeeded.
                                    ' A save that failed validation leaves the page dirty, so the
                                    ' old clinic stays selected.
                                    If result = MessageBoxVM.ButtonPressed.CancelDoNotSave OrElse Not PageIsDirty Then
                                        PageIsDirty = False
                                        m_isClinicChange = True
                                        m_SelectedClinicMonitoring = value
                                        RaisePropertyChanged("SelectedClinic")

                                        RaisePropertyChanged("SelectedClinicMonitoring")
                                        OnSelectedClinicChanged()

                                    End If
                                End Sub, _
                                True)
            Else
                ' With nothing unsaved, the new clinic is applied at once. OnSelectedClinicChanged
                ' then loads its times without marking the page dirty.
                PageIsDirty = False
                m_isClinicChange = True
                m_SelectedClinicMonitoring = value
                RaisePropertyChanged("SelectedClinic")

                RaisePropertyChanged("SelectedClinicMonitoring")
                OnSelectedClinicChanged()
            End If
        End Set
    End Property
    Public Property SelectedSelfAgency() As LocalAgencyMonitoringList
        Get
            Return m_SelectedSelfAgency
        End Get
        Set(ByVal value As LocalAgencyMonitoringList)
            ' Writes m_SelectedLocalAgency directly. Views are told that SelectedLocalAgency
            ' changed, but SelectedLocalAgencyChanged isn't raised from here, so the clinic rows
            ' are rebuilt only when SelectedLocalAgency itself is set.
            m_SelectedSelfAgency = value
            ' need to reset the onsite selected value to null
            m_SelectedOnSiteAgency = Nothing
            m_SelectedLocalAgency = m_SelectedSelfAgency
            RaisePropertyChanged("SelectedSelfAgency", "SelectedOnSiteAgency", "SelectedLocalAgency")
        End Set
    End Property
    Public Property SelectedOnSiteAgency() As LocalAgencyMonitoringList
        Get
            Return m_SelectedOnSiteAgency
        End Get
        Set(ByVal value As LocalAgencyMonitoringList)
            ' This is the mirror of SelectedSelfAgency: picking an on-site agency clears the self
            ' selection, so at most one of the two lists shows a selection.
            m_SelectedOnSiteAgency = value
            ' need to reset the self selected value to null
            m_SelectedSelfAgency = Nothing
            m_SelectedLocalAgency = m_SelectedOnSiteAgency
            RaisePropertyChanged("SelectedOnSiteAgency", "SelectedSelfAgency", "SelectedLocalAgency")
        End Set
    End Property
    Public Property SelectedEmployees() As ObservableCollection(Of EmployeeList)
        Get
            Return m_SelectedEmployees
        End Get
        Set(value As ObservableCollection(Of EmployeeList))
            m_SelectedEmployees = value

            RaisePropertyChanged("SelectedEmployees")
        End Set
    End Property
    Public Property SelectedFunctionalArea() As FunctionalAreas
        Get
            Return m_SelectedFunctionalArea
        End Get
        Set(ByVal value As FunctionalAreas)
            m_SelectedFunctionalArea = value

            RaisePropertyChanged("SelectedFunctionalArea")

            ' The constructor routes this event to OnSelectedFunctionalAreaChanged, which reloads
            ' the task rows for the new area.
            RaiseEvent SelectedFunctionalAreaChanged()

        End Set
    End Property
    Public Property SelectedFiscalYear() As Integer
        Get
            Return m_SelectedFiscalYear
        End Get
        Set(ByVal value As Integer)
            m_SelectedFiscalYear = value

            RaisePropertyChanged("SelectedFiscalYear")

            ' Rebuilds the self and on-site agency lists for the new year. When an agency is
            ' selected, its clinic rows are refreshed as well.
            RaiseEvent SelectedFiscalYearChanged()

        End Set
    End Property
    Public Property SelectedLocalAgency() As LocalAgencyMonitoringList
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal value As LocalAgencyMonitoringList)
            m_SelectedLocalAgency = value

            RaisePropertyChanged("SelectedLocalAgency")

            ' Leads to OnSelectedLocalAgencyChanged, which rebuilds GroupedClinicMonitoring for
            ' this agency and year.
            RaiseEvent SelectedLocalAgencyChanged()

        End Set
    End Property
    Public Property SelectedMonitoringTask() As MonitoringTasks
        Get
            Return m_SelectedMonitoringTask
        End Get
        Set(value As MonitoringTasks)
            m_SelectedMonitoringTask = value

            RaisePropertyChanged("SelectedMonitoringTask")

            RaiseEvent SelectedMonitoringTaskChanged()

        End Set
    End Property
    ''' <summary>The S.W.O.T. analysis popup of the selected monitoring; its Save and Cancel close it.</summary>
    Public Property SWOTPopup() As LocalAgencyMonitoringSWOT
        Get
            Return m_SWOTPopup
        End Get
        Set(value As LocalAgencyMonitoringSWOT)
            m_SWOTPopup = value
            RaisePropertyChanged("SWOTPopup")
        End Set
    End Property
    ''' <summary>Opens the S.W.O.T. analysis of the selected monitoring's local agency monitoring.</summary>
    Public ReadOnly Property SWOTCommand As System.Windows.Input.ICommand
        Get
            ' Each execution replaces SWOTPopup with a new instance, built from the row's
            ' LocalAgencyMonitoringID and the current LocalAgencyName, so nothing carries over
            ' from an earlier popup. CanExecute is False until a clinic is selected. Every read of
            ' the property returns a new RelayCommand.
            Return New RelayCommand(Sub(o) SWOTPopup = New LocalAgencyMonitoringSWOT(m_SelectedClinicMonitoring.LocalAgencyMonitoringID, LocalAgencyName) With {.ShowPopup = True},
                                    Function(o) m_SelectedClinicMonitoring IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property NavPageIsReadOnly As Boolean
        Get
            ' Asks SecurityManager about this page's secure object, passing the base class's
            ' PageIsReadOnly along.
            Return SecurityManager.IsReadOnly(SecureObjects.LocalAgencyMonitoringPage, PageIsReadOnly)
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()


        ' The handlers are attached before Initialize runs. Initialize ends by setting
        ' SelectedFiscalYear, and its event must already reach OnSelectedFiscalYearChanged to fill
        ' the agency lists.
        AddHandler SelectedLocalAgencyChanged, AddressOf OnSelectedLocalAgencyChanged
        ' The SelectedClinic setter calls OnSelectedClinicChanged directly. This handler only
        ' covers raises of the event itself.
        AddHandler SelectedClinicChanged, AddressOf OnSelectedClinicChanged
        AddHandler SelectedFiscalYearChanged, AddressOf OnSelectedFiscalYearChanged
        AddHandler SelectedFunctionalAreaChanged, AddressOf OnSelectedFunctionalAreaChanged
        ' ThreadOption.UIThread makes these handlers run on the UI thread, which they need because
        ' they raise property changes bound to the view.
        EventAggregatorservice.EventService.GetEvent(Of ScheduledStartDateChanged).Subscribe(AddressOf OnScheduledStartDateChanged, ThreadOption.UIThread)
        EventAggregatorservice.EventService.GetEvent(Of ScheduledEndDateChanged).Subscribe(AddressOf OnScheduledEndDateChanged, ThreadOption.UIThread)
        EventAggregatorservice.EventService.GetEvent(Of OnSiteSelfChanged).Subscribe(AddressOf OnOnSiteSelfChanged, ThreadOption.UIThread)

        Initialize()

        ' Resets the flag after loading so that nothing done during construction counts as an
        ' unsaved user edit.
        PageIsDirty = False

        ' Set the page help link.
        Me.HelpLink = Help.Local_Agency_Monitoring
    End Sub

    Public Overrides Sub Unload()
        MyBase.Unload()
        ' Unsubscribes with the same handler methods the constructor subscribed. Without this
        ' call, the aggregator subscriptions stay registered after the page is left.
        EventAggregatorservice.EventService.GetEvent(Of ScheduledStartDateChanged).Unsubscribe(AddressOf OnScheduledStartDateChanged)
        EventAggregatorservice.EventService.GetEvent(Of ScheduledEndDateChanged).Unsubscribe(AddressOf OnScheduledEndDateChanged)
        EventAggregatorservice.EventService.GetEvent(Of OnSiteSelfChanged).Unsubscribe(AddressOf OnOnSiteSelfChanged)
    End Sub
#End Region

#Region "Save and Validate"
    ''' <summary>
    ''' Hooked to OnSelectedClinicChanged in the constructor.
    ''' </summary>
    Public Event SelectedClinicChanged As SelectedClinicChangedEventHandler

    ''' <summary>
    ''' The monitoring records of the selected local agency in the selected fiscal year, one row per
    ''' clinic monitoring.
    ''' </summary>
    Public ReadOnly Property GroupedClinicMonitoring As ObservableCollection(Of ClinicMonitoring)
        Get
            Return m_GroupedClinicMonitoring
        End Get
    End Property

    ''' <summary>
    ''' The task rows of the selected functional area.
    ''' </summary>
    Public ReadOnly Property GroupedMonitoringTasks As ObservableCollection(Of MonitoringTasks)
        Get
            Return m_GroupedMonitoringTasks
        End Get
    End Property

    ''' <summary>
    ''' Checks the selected clinic's schedule: both dates given, the end not before the start, both
    ''' in the selected fiscal year, the end time not before the start time, and on-site or self
    ''' monitoring checked. Shows the summary when anything fails.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        ' Clears every earlier error, including those left by the per-field checks, so the result
        ' reflects only this pass.
        ClearAllValidationErrors()
        If m_SelectedClinicMonitoring IsNot Nothing Then
            Validate("ScheduledStartDate")
            Validate("ScheduledEndDate")
            ValidateSelectedEndTime()
            ' The record needs at least one monitoring type. OnOnSiteSelfChanged removes this
            ' error as soon as either box is toggled.
            If Not m_SelectedClinicMonitoring.ClinicMonitoringModel.IsOnSiteMonitoring AndAlso Not m_SelectedClinicMonitoring.ClinicMonitoringModel.IsSelfMonitoring Then
                AddValidationError("IsOnSiteMonitoring", StringTable.Operations.LocalAgencyMonitoring.ValidationErrorMessages.OnsiteSelfMonitoring, MessageType.Erratum)
            End If
        End If
        UpdateValidationErrorSummary()
        ' With no clinic selected no check runs, so the result rests on the base class's IsValid
        ' after the clear.
        Return IsValid
    End Function

    ''' <summary>
    ''' Stores the selected clinic's monitoring record (its schedule, ranges and monitoring type)
    ''' through the model; the page is clean afterwards.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        ' Save doesn't validate by itself. SavePage runs Validate first, and other callers of
        ' ISavable.Save have to do the same.
        If m_SelectedClinicMonitoring Is Nothing Then Return False
        Dim _model As Tormevo.Model.ClinicMonitoring = m_SelectedClinicMonitoring.ClinicMonitoringModel
        ' The record counts as scheduled exactly when it has a start date, so clearing the start
        ' date also clears IsSchedule.
        _model.IsSchedule = _model.ScheduledStartDate.HasValue
        ' Keeps the ID returned by the model call on the record, so the next AddOrUpdate call
        ' receives it.
        _model.ID = Tormevo.Model.LocalAgencyMonitoring.AddOrUpdateClinicMonitoring(_model)
        PageIsDirty = False
        Return True
    End Function

    ''' <summary>
    ''' Validates, then saves when valid.
    ''' </summary>
    Private Sub SavePage()
        ' AndAlso short-circuits, so Save runs only when Validate passed. On failure the errors
        ' and summary stay visible and PageIsDirty stays True, which the SelectedClinic prompt
        ' relies on.
        If Validate() AndAlso Save() Then
            ClearAllValidationErrors()
        End If
    End Sub

    ''' <summary>
    ''' Checks one scheduled date of the selected clinic: required, in the selected fiscal year,
    ''' and for the end date, not before the start date.
    ''' </summary>
    Private Sub Validate(ByVal PropertyName As String)
        If m_SelectedClinicMonitoring Is Nothing Then Return
        ' Clears only this property's errors, so the other field's messages stay until it is
        ' checked again. An unknown name only clears.
        ClearValidationErrors(PropertyName)
        Dim _start As Date? = m_SelectedClinicMonitoring.ScheduledStartDate
        Dim _end As Date? = m_SelectedClinicMonitoring.ScheduledEndDate
        Select Case PropertyName
            ' Only the first failing rule is reported for each date. For example, an empty start
            ' date gives the required message and the fiscal year isn't checked.
            Case "ScheduledStartDate"
                If Not _start.HasValue Then
                    AddValidationError(PropertyName, StringTable.Operations.LocalAgencyMonitoring.ValidationErrorMessages.MonitoringStartDateRequired, MessageType.Erratum)
                ElseIf FiscalYearOf(_start.Value) <> m_SelectedFiscalYear Then
                    AddValidationError(PropertyName, StringTable.Operations.LocalAgencyMonitoring.ValidationErrorMessages.MonitoringStartDateFiscalYear, MessageType.Erratum)
                End If
            Case "ScheduledEndDate"
                If Not _end.HasValue Then
                    AddValidationError(PropertyName, StringTable.Operations.LocalAgencyMonitoring.ValidationErrorMessages.MonitoringEndDateRequired, MessageType.Erratum)
                ElseIf _start.HasValue AndAlso _end.Value < _start.Value Then
                    AddValidationError(PropertyName, StringTable.Operations.LocalAgencyMonitoring.ValidationErrorMessages.MonitoringEndDateBeforeStartDate, MessageType.Erratum)
                ElseIf FiscalYearOf(_end.Value) <> m_SelectedFiscalYear Then
                    AddValidationError(PropertyName, StringTable.Operations.LocalAgencyMonitoring.ValidationErrorMessages.MonitoringEndDateFiscalYear, MessageType.Erratum)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' On a one-day schedule the end time may not be before the start time.
    ''' </summary>
    Private Sub ValidateSelectedEndTime()
        ' Clears first, so the error disappears even when no clinic is selected any more.
        ClearValidationErrors("SelectedScheduledEndTime")
        If m_SelectedClinicMonitoring Is Nothing Then Return
        ' Nullable.Equals also treats two empty dates as equal, so the time rule applies then too.
        ' For example, on the same date an end of 08:30 against a start of 09:00 fails, while on
        ' two different dates it passes.
        If m_SelectedScheduledStartTime.HasValue AndAlso m_SelectedScheduledEndTime.HasValue AndAlso
           Nullable.Equals(m_SelectedClinicMonitoring.ScheduledStartDate, m_SelectedClinicMonitoring.ScheduledEndDate) AndAlso
           m_SelectedScheduledEndTime.Value < m_SelectedScheduledStartTime.Value Then
            AddValidationError("SelectedScheduledEndTime", StringTable.Operations.LocalAgencyMonitoring.ValidationErrorMessages.MonitoredEndTime, MessageType.Erratum)
        End If
    End Sub

    Private Sub UpdateValidationErrorSummary()
        If Me.ValidationErrors.Count > 0 Then
            ' Setting False first makes the final True a change from the current value, even when
            ' the summary was already showing.
            Me.IsValidationErrorSummaryVisible = False
            Me.IsValidationErrorSummaryVisible = True
        Else
            Me.IsValidationErrorSummaryVisible = False
        End If
    End Sub

    ''' <summary>
    ''' The federal fiscal year of a date: it begins on October 1st.
    ''' </summary>
    Private Shared Function FiscalYearOf(ByVal Value As Date) As Integer
        ' For example, 2023-10-01 gives 2024 and 2023-09-30 gives 2023.
        Return If(Value.Month >= 10, Value.Year + 1, Value.Year)
    End Function
#End Region

#Region "Loading"
    ''' <summary>
    ''' Loads the local agencies and the functional areas and selects the current fiscal year,
    ''' which fills the self and on-site lists.
    ''' </summary>
    Private Sub Initialize()
        LocalAgencyList = LocalAgency.GetAllLocalAgencies()
        ' Areas whose IsActive is Nothing count as inactive, because GetValueOrDefault yields
        ' False.
        m_FunctionalAreaList = Tormevo.Model.LocalAgencyMonitoring.GetAllMonitoringFunctionalAreas().Where(Function(_fa) _fa.IsActive.GetValueOrDefault).ToList()
        m_FunctionalAreaMonitorList = New ObservableCollection(Of FunctionalAreas)(m_FunctionalAreaList.Select(Function(_fa) New FunctionalAreas With {.ID = _fa.ID, .Name = _fa.Name}))
        ' Set last, so that the agency list is loaded before the fiscal year handler walks it. A
        ' Today of 2024-11-05, for instance, selects FY 2025.
        SelectedFiscalYear = FiscalYearOf(Date.Today)
    End Sub

    ''' <summary>
    ''' Fills the self and on-site lists with the local agencies that have a self or an on-site
    ''' monitoring scheduled in the selected fiscal year.
    ''' </summary>
    Private Sub OnSelectedFiscalYearChanged()
        Dim _self As New ObservableCollection(Of LocalAgencyMonitoringList)
        Dim _onSite As New ObservableCollection(Of LocalAgencyMonitoringList)
        ' Makes one model query per agency. An agency with both kinds of monitoring in the year
        ' appears in both lists, and an agency with none appears in neither.
        For Each _agency As LocalAgency In m_LocalAgencyList
            Dim _monitorings As List(Of Tormevo.Model.ClinicMonitoring) = MonitoringsInFiscalYear(_agency.ID)
            If _monitorings.Any(Function(_m) _m.IsSelfMonitoring) Then
                _self.Add(New LocalAgencyMonitoringList With {.LocalAgencyName = _agency.LocalAgencyName, .MonitoringType = "Self"})
            End If
            If _monitorings.Any(Function(_m) _m.IsOnSiteMonitoring) Then
                _onSite.Add(New LocalAgencyMonitoringList With {.LocalAgencyName = _agency.LocalAgencyName, .MonitoringType = "On-Site"})
            End If
        Next
        ' New collections replace the old ones, so the views rebind through the property
        ' notifications instead of seeing item changes.
        LocalAgencySelfList = _self
        LocalAgencyOnSiteList = _onSite
        ' Refreshes the clinic rows for the new year. The selected agency object may come from the
        ' old list; the refresh still finds the agency because it matches by name.
        If m_SelectedLocalAgency IsNot Nothing Then OnSelectedLocalAgencyChanged()
    End Sub

    ''' <summary>
    ''' Lists the selected local agency's monitoring records of the selected fiscal year.
    ''' </summary>
    Private Sub OnSelectedLocalAgencyChanged()
        ' Clears first, so the grid is empty when no agency is selected or no agency matches.
        m_GroupedClinicMonitoring.Clear()
        If m_SelectedLocalAgency Is Nothing Then
            LocalAgencyName = Nothing
            Return
        End If
        LocalAgencyName = m_SelectedLocalAgency.LocalAgencyName
        ' Matches on name, so with duplicate names the first agency in LocalAgencyList wins. The
        ' rows include both self and on-site records, whichever list the selection came from.
        Dim _agency As LocalAgency = m_LocalAgencyList.FirstOrDefault(Function(_la) _la.LocalAgencyName = m_SelectedLocalAgency.LocalAgencyName)
        If _agency Is Nothing Then Return
        For Each _m As Tormevo.Model.ClinicMonitoring In MonitoringsInFiscalYear(_agency.ID)
            Dim _row As New ClinicMonitoring(_m)
            _row.LocalAgencyOrClinic = _agency.LocalAgencyName
            ' Every row is labelled with the selected year, which MonitoringsInFiscalYear already
            ' guarantees from each row's start date.
            _row.FFY = m_SelectedFiscalYear.ToString()
            m_GroupedClinicMonitoring.Add(_row)
        Next
        RaisePropertyChanged("GroupedClinicMonitoring")
    End Sub

    ''' <summary>
    ''' Shows the selected clinic's schedule; the time and range setters write through to its model.
    ''' </summary>
    Private Sub OnSelectedClinicChanged()
        ' With no clinic, the previous clinic's cached times and m_ClinicMonitor stay in place.
        If m_SelectedClinicMonitoring Is Nothing Then Return
        m_ClinicMonitor = m_SelectedClinicMonitoring.ClinicMonitoringModel
        ' Loads the backing fields rather than the setters, because the setters would write the
        ' values back and mark the page dirty. A clinic switch therefore leaves the page clean.
        m_SelectedScheduledStartTime = m_SelectedClinicMonitoring.MonitoringStartTime
        m_SelectedScheduledEndTime = m_SelectedClinicMonitoring.MonitoringEndTime
        m_SelectedStartTime = m_ClinicMonitor.ScheduledStartTime
        m_SelectedEndTime = m_ClinicMonitor.ScheduledEndTime
        RaisePropertyChanged("ScheduledStartDate", "ScheduledEndDate", "SelectedScheduledStartTime", "SelectedScheduledEndTime", "SelectedStartTime", "SelectedEndTime")
        ' Drops errors that belonged to the previous clinic, so the summary doesn't show stale
        ' messages.
        ClearAllValidationErrors()
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>
    ''' Lists the tasks of the selected functional area.
    ''' </summary>
    Private Sub OnSelectedFunctionalAreaChanged()
        ' Clears before the Nothing check, so deselecting an area leaves the task grid empty.
        m_GroupedMonitoringTasks.Clear()
        If m_SelectedFunctionalArea Is Nothing Then Return
        MonitoringTasksPopupTitle = m_SelectedFunctionalArea.Name
        ' Assigning through the property raises its notification, and the loop below then reads
        ' the same list from m_MonitoringTasks.
        MonitoringTasks = Tormevo.Model.LocalAgencyMonitoring.GetClinicTaskListByFunctionalArea(m_SelectedFunctionalArea.ID)
        For Each _task As ClinicMonitoringTask In m_MonitoringTasks
            ' Each row carries the area's ID and name along with the task, so a row can be traced
            ' back to its area on its own.
            m_GroupedMonitoringTasks.Add(New MonitoringTasks With {.TaskName = CStr(_task.Name), .TaskDescription = _task.Description,
                                                                   .MonitoringFunctionalAreaID = m_SelectedFunctionalArea.ID,
                                                                   .FunctionalAreaName = m_SelectedFunctionalArea.Name})
        Next
        RaisePropertyChanged("GroupedMonitoringTasks")
    End Sub

    Private Sub OnScheduledStartDateChanged(ByVal Changed As Boolean)
        ' The Changed argument is ignored. Any publish marks the page dirty and re-reads the date
        ' from the selected row.
        PageIsDirty = True
        RaisePropertyChanged("ScheduledStartDate")
    End Sub

    Private Sub OnScheduledEndDateChanged(ByVal Changed As Boolean)
        PageIsDirty = True
        RaisePropertyChanged("ScheduledEndDate")
    End Sub

    Private Sub OnOnSiteSelfChanged(ByVal Changed As Boolean)
        PageIsDirty = True
        ' Removes the missing-type error without re-checking. Validate adds it again if both boxes
        ' end up cleared.
        ClearValidationErrors("IsOnSiteMonitoring")
    End Sub

    Private Function MonitoringsInFiscalYear(ByVal LocalAgencyID As Integer) As List(Of Tormevo.Model.ClinicMonitoring)
        ' Records without a start date are left out, and the year is decided by the start date
        ' alone. For example, a schedule from 2024-09-28 to 2024-10-03 belongs to FY 2024.
        Return Tormevo.Model.LocalAgencyMonitoring.GetClinicMonitoringByLocalAgencyID(LocalAgencyID).
            Where(Function(_m) _m.ScheduledStartDate.HasValue AndAlso FiscalYearOf(_m.ScheduledStartDate.Value) = m_SelectedFiscalYear).ToList()
    End Function
#End Region

End Class
