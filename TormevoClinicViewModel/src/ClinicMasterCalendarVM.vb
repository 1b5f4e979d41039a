' Drives a clinic master calendar view model: it builds search panels on demand and routes their
' search clicks into OnSearchCriteriaChanged, which loads a matching task context, builds a filter
' and runs OnSearch, after which OnSearchCompleted picks the date to select. Popups opened from
' ManageAppointments or from the availability search panel are tracked by pairs of private flags,
' and the OnShowOrHide handlers set one flag plus the child's ShowPopup, then raise change notices
' for combined properties that return whichever child is open. Three show flags for appointments,
' classes and staff events choose the task context, and SaveAppUserCalendarCriteria stores them
' per user and clinic. Each constructor runs Initialize after the base constructor, and
' ReInitialize resets most fields before searching again.
Imports Microsoft.Practices.Composite.Presentation
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Input
Imports System.Transactions


Imports Tormevo.Framework
Imports Tormevo.Framework.Attributes
Imports Tormevo.Model.Lookup

Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' ClinicMaterCalendarVM 
''' - This will handle all the logic for the ClinicMasterCalendar.
''' - Since we have the ClinicMasterCalendar Taking care of its own generic tasks we will not have to handle some of its task in here itself.
''' 
''' - ClinicMasterCalendarVM 
'''     - AppointmentAvailabilitySearchPanel
'''     - ScheduledAppointmentSearchPanel
'''     - StaffEventSearchPanel
''' 
''' </summary>
''' <remarks></remarks>
Public Class ClinicMasterCalendarVM
    Inherits CalendarViewModelBase(Of ClinicCalendarTaskContext)

#Region " Class Properties "

    ''' <summary>
    '''  Field to hold the ClinicMasterCalendar Clinic to Schedule Appointment for 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Clinic As Model.Clinic
    ''' <summary>The time of day a selected date opens at: the earliest start of the clinic's default hours.</summary>
    Private m_SelectedDateDefaultDisplayTime As TimeSpan
    ''' <summary>Whether a calendar search is running; cleared when the search completes.</summary>
    Private m_IsSearchInProgress As Boolean

#Region " FamilySelectedd Event "
    ''' <summary>
    ''' Prepare for Selected Family property change
    ''' When Family is selected on search panel, we need to update master calendar to SelectedFamilyId =Family.ID, so that on
    ''' save it saves to only selected family.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event FamilySelected(Family As Model.Family)

#End Region

#Region " SelectedToKeepAllDuplicateAppointments Event, SelectedToKeepsDuplicateAppointment Event"
    Public Event SelectedToKeepAllDuplicateAppointments()
    Public Event SelectedToKeepDuplicateAppointment(AppointmentID As Integer)
#End Region

#Region " AppointmentAvailabilitySearchPanel Property "

    ''' <summary>
    ''' Field to hold the ClinicMasterCalendar AppointmentAvailabilitySearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AppointmentAvailabilitySearchPanel As AppointmentAvailabilitySearch

    ''' <summary>
    ''' AppointmentAvailabilitySearchPanel view model. Public property to expose ClinicMasterCalendar- AppointmentAvailabilitySearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AppointmentAvailabilitySearchPanel() As AppointmentAvailabilitySearch
        Get
            ' construct the search panel, if it does not exist
            If m_AppointmentAvailabilitySearchPanel Is Nothing Then
                ' Built on first read and given this view model as its owner. Because the handlers
                ' below are attached here, a panel is wired once per instance. ReInitialize sets
                ' the field back to Nothing, so the next read builds and wires a fresh panel.
                m_AppointmentAvailabilitySearchPanel = New AppointmentAvailabilitySearch(Me)

                ' Shares OnSearchCriteriaChanged with the other search panels. The panel supplies
                ' both the criteria and the ClinicMasterCalendarSearchType that decides which task
                ' context is loaded.
                AddHandler m_AppointmentAvailabilitySearchPanel.SearchClicked, AddressOf OnSearchCriteriaChanged
                AddHandler m_AppointmentAvailabilitySearchPanel.ShowFamilySearch, AddressOf OnSelectFamily
                AddHandler m_AppointmentAvailabilitySearchPanel.ShowNewFamily, AddressOf OnNewFamily
                ' OnUpdateSelectedFamily only stores the family in m_SelectedFamily. This class's
                ' own FamilySelected event is not raised on this path.
                AddHandler m_AppointmentAvailabilitySearchPanel.FamilySelected, AddressOf OnUpdateSelectedFamily
                ' The popup events below pass a caller string. The handlers compare it with
                ' "ClinicMasterCalendarAppointmentAvailabilitySearchPanel" to decide which
                ' visibility flag and which child view model to change.
                AddHandler m_AppointmentAvailabilitySearchPanel.ShowOrHideManageDuplicateAppointments, AddressOf OnShowOrHideDuplicateAppointments
                AddHandler m_AppointmentAvailabilitySearchPanel.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnShowOrHideManagePendingListAppointmentsConfirmation
                AddHandler m_AppointmentAvailabilitySearchPanel.ShowOrHideAddAssetsToAppointment, AddressOf OnShowOrHideAddAssetsToAppointment
                ' Re-raises the property change so bindings re-read the panel after it reloads its
                ' contents.
                AddHandler m_AppointmentAvailabilitySearchPanel.Reloaded, AddressOf OnAvailabilitySearchPanelReloaded

            End If

            Return m_AppointmentAvailabilitySearchPanel
        End Get
        Set(value As AppointmentAvailabilitySearch)
            ' Assigning through the setter attaches none of the handlers above. If the value is
            ' Nothing, the next read builds and wires a new panel.
            m_AppointmentAvailabilitySearchPanel = value
            RaisePropertyChanged("AppointmentAvailabilitySearchPanel")
        End Set
    End Property

#End Region

#Region " ScheduledAppointmentSearchPanel Property "

    ''' <summary>
    ''' Field to hold the ClinicMasterCalendar ScheduledAppointmentSearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ScheduledAppointmentSearchPanel As AppointmentSearch

    ''' <summary>
    ''' ScheduledAppointmentSearchPanel view model. Public property to expose ClinicMasterCalendar- ScheduledAppointmentSearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ScheduledAppointmentSearchPanel() As AppointmentSearch
        Get
            ' construct the search panel, if it does not exist
            If m_ScheduledAppointmentSearchPanel Is Nothing Then
                ' Built on first read with its search handler attached once. ReInitialize clears
                ' the field, so the getter then builds a replacement.
                m_ScheduledAppointmentSearchPanel = New AppointmentSearch
                AddHandler m_ScheduledAppointmentSearchPanel.SearchClicked, AddressOf OnSearchCriteriaChanged
            End If

            Return m_ScheduledAppointmentSearchPanel
        End Get
    End Property

#End Region

#Region " StaffEventSearchPanel  Property "

    ''' <summary>
    ''' Field to hold the ClinicMasterCalendar StaffEventSearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_StaffEventSearchPanel As StaffEventSearch

    ''' <summary>
    ''' StaffEventSearchPanel view model. Public property to expose ClinicMasterCalendar- StaffEventSearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property StaffEventSearchPanel() As StaffEventSearch
        Get
            ' construct the search panel, if it does not exist
            If m_StaffEventSearchPanel Is Nothing Then
                m_StaffEventSearchPanel = New StaffEventSearch
                ' The staff event panel raises a separate event for the master calendar, but it
                ' lands in the same handler with its own search type.
                AddHandler m_StaffEventSearchPanel.SearchClickedForClinicMasterCalendar, AddressOf OnSearchCriteriaChanged
            End If

            Return m_StaffEventSearchPanel
        End Get
    End Property

#End Region

#Region " ScheduledNutritionEducationClassSearchPanel  Property "

    ''' <summary>
    ''' Field to hold the ClinicMasterCalendar NutritionEducationClassSearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ScheduledNutritionEducationClassSearchPanel As NutritionEducationClassSearch

    ''' <summary>
    ''' NutritionEducationClassSearchPanel view model. Public property to expose ClinicMasterCalendar- NutritionEducationClassSearchPanel 
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property NutritionEducationClassSearchPanel() As NutritionEducationClassSearch
        Get
            ' construct the ClinicMasterCalendar NutritionEducationClassSearch, If not exist
            If m_ScheduledNutritionEducationClassSearchPanel Is Nothing Then
                ' Built on first read like the other panels. ReInitialize clears this field, so a
                ' fresh panel is built after a reset.
                m_ScheduledNutritionEducationClassSearchPanel = New NutritionEducationClassSearch
                AddHandler m_ScheduledNutritionEducationClassSearchPanel.SearchClicked, AddressOf OnSearchCriteriaChanged
            End If

            Return m_ScheduledNutritionEducationClassSearchPanel
        End Get
    End Property

#End Region

#Region "Clinic Property"

    ''' <summary>
    ''' Cache for ActiveContextClinic. Nothing forces a lookup on the next read, and ReInitialize
    ''' sets it back to Nothing.
    ''' </summary>
    Private m_ActiveContextClinic As Model.Clinic = Nothing

    ''' <summary>
    ''' Clinic Property for the clinic viewmodel.  Allows us get this information from the 
    '''  report tasks using the LoadActiveContext and SaveActiveContext
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ActiveContextClinic As Model.Clinic
        Get
            ' The cache is refreshed when it is empty or when the first group in the active search
            ' criteria names another clinic. For example, a cached clinic 4 and criteria group 7
            ' cause a reload. The criteria must have at least one group, or Groups(0) throws.
            If m_ActiveContextClinic Is Nothing OrElse m_ActiveContextClinic.ID <> ActiveTaskContext.SearchCriteria.Groups(0).ID Then

                ' When the group is the current clinic, the loaded Clinic.Current object is reused
                ' instead of calling GetClinic.
                If ActiveTaskContext.SearchCriteria.Groups(0).ID = Model.Clinic.Current.ID Then
                    m_ActiveContextClinic = Model.Clinic.Current
                Else
                    m_ActiveContextClinic = Model.Clinic.GetClinic(ActiveTaskContext.SearchCriteria.Groups(0).ID)
                End If
            End If
            Return m_ActiveContextClinic
        End Get
    End Property

#End Region

#Region "2. NewFamily Child View"

    ''' <summary>
    ''' NewFamily ChildView within ClinicMasterCalendar
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NewFamily() As ApplicantVM
        Get
            ' Nothing until OnNewFamily creates it. ReInitialize clears it again.
            Return m_NewFamily
        End Get
    End Property

    ''' <summary>
    ''' Exposes the applicant stand alone control on view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AddParticipant() As ApplicantControl
        Get
            ' Nothing until OnAddParticipant builds the control. ReInitialize clears it again.
            Return m_AddParticipant
        End Get
    End Property

#End Region

#Region "SelectedFamily Property"
    ''' <summary>
    ''' Selected Family on Master calendar
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SelectedFamily As Model.Family

    ''' <summary>
    ''' Family passed in when adding a participant
    ''' </summary>
    ''' <remarks></remarks>
    Private m_tempSelectedFamily As Model.Family

    ''' <summary>
    '''  SelectedFamily on Master calendar
    ''' 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <CalendarActiveContext("SelectedFamily")>
    Public Property SelectedFamily() As Model.Family
        Get
            ' The getter and setter raise no property change, so bindings are not told when this
            ' value moves. Several handlers also write m_SelectedFamily directly.
            Return m_SelectedFamily
        End Get
        Set(value As Model.Family)
            m_SelectedFamily = value
        End Set
    End Property

#End Region

#Region " SelectFamilyVM Property"

    Private m_SelectFamilyVM As SelectFamily
    ''' <summary>
    ''' Initialize and ReInitialize assign a new SelectFamily here and then attach FamilySelected
    ''' and Cancelled handlers to the backing field.
    ''' </summary>
    Public Property SelectFamilyVM() As SelectFamily
        Get
            Return m_SelectFamilyVM
        End Get
        Set(value As SelectFamily)
            m_SelectFamilyVM = value
            RaisePropertyChanged("SelectFamilyVM")
        End Set
    End Property

#End Region

#Region " Popup Window Visibility Properties "

    ''' <summary>
    ''' Returns the duplicate appointments view model from whichever source has its flag set. The
    ''' ManageAppointments source is checked first, so it wins when both flags are set. Returns
    ''' Nothing when neither is set.
    ''' </summary>
    Public ReadOnly Property DuplicateAppointments As ManageDuplicateAppointments
        Get
            If m_IsManageAppointmentsDuplicateAppointmentsPopupVisible Then
                Return ManageAppointmentsVM.AvailabilitySearch.QuickAppointmentSchedulingVM.ManageDuplicateAppointmentsVM
            ElseIf m_IsQuickAppointmentsDuplicateAppointmentsPopupVisible Then
                Return AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.ManageDuplicateAppointmentsVM
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Show a popup window asking if the user wants to cancel
    ''' future appointments after canceling the selected appointment
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsCalendarFutureAppointmentCancelPopupVisible As Boolean

    ''' <summary>
    ''' Holds True/False for showing  future appointment popup window
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsManageAppointmentsFutureAppointmentCancelPopupVisible As Boolean

    ''' <summary>
    ''' Show a popup window asking if the user wants to replace all duplicate future appointments
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsManageAppointmentsDuplicateAppointmentsPopupVisible As Boolean

    ''' <summary>
    ''' Show a popup window asking if the user wants to replace all duplicate future appointments
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsQuickAppointmentsDuplicateAppointmentsPopupVisible As Boolean

    ''' <summary>
    ''' Show a popup window asking if the user wants to schedule patients in pending list
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsManageAppointmentsPendingListConfirmationPopupVisible As Boolean

    ''' <summary>
    '''  Private storage of flag to indicate if the Pendinglist Popup Should Show.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsQuickAppointmentsPendingListConfirmationPopupVisible As Boolean

    ''' <summary>
    ''' Shows or hides the duplicate appointments popup window
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsDuplicateAppointmentsPopupVisible() As Boolean
        Get
            ' True while either source shows its duplicate appointments popup. The view binds to
            ' this one property.
            Return m_IsManageAppointmentsDuplicateAppointmentsPopupVisible OrElse m_IsQuickAppointmentsDuplicateAppointmentsPopupVisible
        End Get
        Set(ByVal value As Boolean)
            Dim eventResult As Boolean

            'Set Parameter to perform the OnShowOrHideDuplicateAppointments Event.
            eventResult = (Not value) AndAlso (m_IsManageAppointmentsDuplicateAppointmentsPopupVisible OrElse m_IsQuickAppointmentsDuplicateAppointmentsPopupVisible)

            If (eventResult) Then
                If (m_IsManageAppointmentsDuplicateAppointmentsPopupVisible) Then
                    OnShowOrHideDuplicateAppointments("ManageAppointments", False)
                ElseIf (m_IsQuickAppointmentsDuplicateAppointmentsPopupVisible) Then
                    OnShowOrHideDuplicateAppointments("ClinicMasterCalendarAppointmentAvailabilitySearchPanel", False)
                End If
            End If
        End Set
    End Property

    Public Property IsPendingListppointmentConfirmationPopupVisible() As Boolean
        Get
            ' True while either the ManageAppointments or the quick scheduling pending list
            ' confirmation is open.
            Return m_IsManageAppointmentsPendingListConfirmationPopupVisible OrElse m_IsQuickAppointmentsPendingListConfirmationPopupVisible
        End Get
        Set(ByVal value As Boolean)
            Dim eventResult As Boolean

            ' Same pattern as the duplicate appointments setter: only a False value with an open
            ' popup acts, and the ManageAppointments source is closed before the availability
            ' panel source.
            eventResult = (Not value) AndAlso (m_IsManageAppointmentsPendingListConfirmationPopupVisible OrElse m_IsQuickAppointmentsPendingListConfirmationPopupVisible)
            If (eventResult) Then
                If (m_IsManageAppointmentsPendingListConfirmationPopupVisible) Then
                    OnShowOrHideManagePendingListAppointmentsConfirmation("ManageAppointments", False)
                ElseIf (m_IsQuickAppointmentsPendingListConfirmationPopupVisible) Then
                    OnShowOrHideManagePendingListAppointmentsConfirmation("ClinicMasterCalendarAppointmentAvailabilitySearchPanel", False)
                End If
            End If
        End Set
    End Property

    Public Property IsCancelFutureAppointmentsPopupVisible() As Boolean
        Get
            ' Combines the flag for the cancel popup opened from ManageAppointments with the flag
            ' for the one opened from the calendar itself.
            Return m_IsManageAppointmentsFutureAppointmentCancelPopupVisible OrElse m_IsCalendarFutureAppointmentCancelPopupVisible
        End Get
        Set(ByVal value As Boolean)
            Dim eventResult As Boolean

            ' Only a False value with an open popup acts. "ManageAppointments" is checked first,
            ' and "ClinicMasterCalendar" is the caller string used for the calendar's own cancel
            ' popup.
            eventResult = (Not value) AndAlso (m_IsManageAppointmentsFutureAppointmentCancelPopupVisible OrElse m_IsCalendarFutureAppointmentCancelPopupVisible)
            If (eventResult) Then
                If (m_IsManageAppointmentsFutureAppointmentCancelPopupVisible) Then
                    OnShowOrHideCancelFutureAppointments("ManageAppointments", False)
                ElseIf (m_IsCalendarFutureAppointmentCancelPopupVisible) Then
                    OnShowOrHideCancelFutureAppointments("ClinicMasterCalendar", False)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Show a popup window asking if the user wants to show duplicate applicant search results
    ''' window.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsNewFamilyDuplicateSearchResultsPopupVisible As Boolean
    ''' <summary>
    ''' Show a popup window asking if the user wants to show duplicate applicant search results for AddParticipant
    ''' window.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsAddParticipantDuplicateSearchResultsPopupVisible As Boolean
    ''' <summary>
    ''' Public property that indicates if the user wants to show duplicate applicant search results
    ''' window.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsParticipantsDuplicateSearchResultsPopupVisible() As Boolean
        Get
            ' True while the duplicate participant results from either New Family or Add
            ' Participant are shown.
            Return m_IsNewFamilyDuplicateSearchResultsPopupVisible OrElse m_IsAddParticipantDuplicateSearchResultsPopupVisible
        End Get
        Set(ByVal value As Boolean)
            Dim eventResult As Boolean

            ' Closing goes through the matching duplicate results handler. New Family is tried
            ' before Add Participant.
            eventResult = (Not value) AndAlso (m_IsNewFamilyDuplicateSearchResultsPopupVisible OrElse m_IsAddParticipantDuplicateSearchResultsPopupVisible)
            If (eventResult) Then
                If (m_IsNewFamilyDuplicateSearchResultsPopupVisible) Then
                    OnNewFamilyDuplicateParticpantResultsShowOrHide(False)
                ElseIf (m_IsAddParticipantDuplicateSearchResultsPopupVisible) Then
                    OnAddParticipantDuplicateParticpantResultsShowOrHide(False)
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns the duplicate search results of the source whose flag is set, New Family first. Both
    ''' sources must already exist when their flag is True, since nothing here checks them for
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ParticipantsDuplicateSearchResults() As DuplicateSearchVM
        Get
            If (m_IsNewFamilyDuplicateSearchResultsPopupVisible) Then
                Return NewFamily.ApplicantControlVM.DuplicateSearchResultsVM
            ElseIf (m_IsAddParticipantDuplicateSearchResultsPopupVisible) Then
                Return AddParticipant.DuplicateSearchResultsVM
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Follows the same source order as ParticipantsDuplicateSearchResults. A fixed title is
    ''' returned when neither popup is open.
    ''' </summary>
    Public ReadOnly Property ParticipantsDuplicateSearchResultsPopupTitle() As String
        Get
            If (m_IsNewFamilyDuplicateSearchResultsPopupVisible) Then
                Return NewFamily.ApplicantControlVM.DuplicateSearchResultsPopupTitle
            ElseIf (m_IsAddParticipantDuplicateSearchResultsPopupVisible) Then
                Return AddParticipant.DuplicateSearchResultsPopupTitle
            Else
                Return "Duplicate Participants - Search Results"""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the m_ManageAppointments field directly rather than the property, with the same
    ''' ManageAppointments-first order as the other combined popups.
    ''' </summary>
    Public ReadOnly Property PendingListAppointmentsConfirmation() As PendingListAppointmentsConfirmation
        Get
            If (m_IsManageAppointmentsPendingListConfirmationPopupVisible) Then
                Return m_ManageAppointments.AvailabilitySearch.QuickAppointmentSchedulingVM.PendingListConfirmation
            ElseIf (m_IsQuickAppointmentsPendingListConfirmationPopupVisible) Then
                Return AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.PendingListConfirmation
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region " AddAssetsToAppointmentVM Property "

    ''' <summary>
    ''' Returns the add assets view model of the source whose flag is set, ManageAppointments first,
    ''' or Nothing when no add assets popup is open.
    ''' </summary>
    Public ReadOnly Property AddAssetsToAppointmentVM() As AddAssetsToAppointment
        Get
            If (m_IsManageAppointmentsAddAssetToAppointmentVisible) Then
                Return ManageAppointmentsVM.AvailabilitySearch.QuickAppointmentSchedulingVM.AddAssetsToAppointmentVM
            ElseIf (m_IsAppointmentAvailabilitySearchAddAssetToAppointmentVisible) Then
                Return AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.AddAssetsToAppointmentVM
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Field to hold flag to control 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsManageAppointmentsAddAssetToAppointmentVisible As Boolean

    ''' <summary>
    ''' Set by OnShowOrHideAddAssetsToAppointment when the availability search panel is the caller.
    ''' </summary>
    Private m_IsAppointmentAvailabilitySearchAddAssetToAppointmentVisible As Boolean

    Public Property IsAddAssetsToAppointmentVisible() As Boolean
        Get
            ' True while the add assets popup is open from either source.
            Return m_IsManageAppointmentsAddAssetToAppointmentVisible OrElse m_IsAppointmentAvailabilitySearchAddAssetToAppointmentVisible
        End Get
        Set(ByVal value As Boolean)
            Dim eventResult As Boolean

            ' Only a False value with an open popup acts. The ManageAppointments source is closed
            ' before the availability panel source.
            eventResult = (Not value) AndAlso (m_IsManageAppointmentsAddAssetToAppointmentVisible OrElse m_IsAppointmentAvailabilitySearchAddAssetToAppointmentVisible)
            If (eventResult) Then
                If (m_IsManageAppointmentsAddAssetToAppointmentVisible) Then
                    OnShowOrHideAddAssetsToAppointment("ManageAppointments", False)
                ElseIf (m_IsAppointmentAvailabilitySearchAddAssetToAppointmentVisible) Then
                    OnShowOrHideAddAssetsToAppointment("ClinicMasterCalendarAppointmentAvailabilitySearchPanel", False)
                End If
            End If
        End Set
    End Property

#End Region

#Region "IsEditMasterCalendarSlotDetailsVisible "
    Private m_IsEditMasterCalendarSlotDetailsVisible As Boolean

    Public Property IsEditMasterCalendarSlotDetailsVisible() As Boolean
        Get
            ' Set True by OnOpenModifyTimeSlotDetails and False when the edit popup is cancelled.
            Return m_IsEditMasterCalendarSlotDetailsVisible
        End Get
        Set(value As Boolean)
            m_IsEditMasterCalendarSlotDetailsVisible = value
            RaisePropertyChanged("IsEditMasterCalendarSlotDetailsVisible")
        End Set
    End Property
#End Region

#Region "IsAddMasterCalendarSlotVisible"
    Private m_IsAddMasterCalendarSlotVisible As Boolean

    ''' <summary>
    ''' Holds true/false for AddMasterCalendarSlot popup control.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsAddMasterCalendarSlotVisible() As Boolean
        Get
            ' Set True by OnOpenAddMasterCalendarSlot, and False when the add popup is saved or
            ' cancelled.
            Return m_IsAddMasterCalendarSlotVisible
        End Get
        Set(value As Boolean)
            m_IsAddMasterCalendarSlotVisible = value
            RaisePropertyChanged("IsAddMasterCalendarSlotVisible")
        End Set
    End Property
#End Region

#Region "SelectedAppointmentIDs"

    ''' <summary>
    ''' Holds a List of integer,representing assets that are recently added to appointment.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SelectedAppointmentIDs As New List(Of Integer)


#End Region

#Region "Validation Errors"

    ''' <summary>
    ''' Combine all ClinicMasterCalendar validation errors into one list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get

            ' Rebuilt on every read, starting from the base class errors. Concat is deferred, so
            ' the child lists are read when the result is enumerated, not here. The panels are
            ' tested through their fields so that reading errors does not build panels that were
            ' never opened.
            m_Errors = MyBase.ValidationErrors

            ' get search panel errors
            If m_AppointmentAvailabilitySearchPanel IsNot Nothing Then m_Errors = m_Errors.Concat(m_AppointmentAvailabilitySearchPanel.ValidationErrors)
            If m_ScheduledNutritionEducationClassSearchPanel IsNot Nothing Then m_Errors = m_Errors.Concat(NutritionEducationClassSearchPanel.ValidationErrors)
            If m_ScheduledAppointmentSearchPanel IsNot Nothing Then m_Errors = m_Errors.Concat(ScheduledAppointmentSearchPanel.ValidationErrors)
            If m_StaffEventSearchPanel IsNot Nothing Then m_Errors = m_Errors.Concat(StaffEventSearchPanel.ValidationErrors)
            If NewFamily IsNot Nothing Then m_Errors = m_Errors.Concat(NewFamily.ValidationErrors)
            If ManageAppointmentsVM IsNot Nothing Then m_Errors = m_Errors.Concat(ManageAppointmentsVM.ValidationErrors)
            If AddParticipant IsNot Nothing Then m_Errors = m_Errors.Concat(AddParticipant.ValidationErrors)
            Return m_Errors

        End Get
    End Property

#End Region

    Public ReadOnly Property IsResourceBasedClinic() As Boolean
        Get
            ' Depends on ActiveContextClinic, so the active search criteria must name a clinic
            ' whose Configuration is set.
            Return ActiveContextClinic.Configuration.UsesResourceBasedTemplates
        End Get
    End Property

#Region "Default Time Proeprty"

    Private m_ClinicDayDisplayTime As TimeSpan

    ''' <summary>
    ''' Backed by its own field. Initialize sets it to the earliest start of the clinic's default
    ''' hours.
    ''' </summary>
    Public Overrides Property DisplayTime() As System.TimeSpan
        Get
            Return m_ClinicDayDisplayTime
        End Get
        Set(value As TimeSpan)
            m_ClinicDayDisplayTime = value
            RaisePropertyChanged("DisplayTime")
        End Set
    End Property

#End Region

#Region "Page Dirty Indicator"

    Private m_PageIsDirty As Boolean
    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' Also reports dirty while the staff event details view is shown and has unsaved
            ' changes of its own.
            Return m_PageIsDirty OrElse (m_StaffEventDetailsVisible AndAlso Me.StaffEventDetails IsNot Nothing AndAlso Me.StaffEventDetails.PageIsDirty)
        End Get
        Set(ByVal value As Boolean)
            ' Clearing the flag also clears the staff event details' own flag, so the getter's
            ' second term stops reporting dirty.
            If Not value Then
                If Me.StaffEventDetails IsNot Nothing AndAlso Me.StaffEventDetails.PageIsDirty Then
                    Me.StaffEventDetails.PageIsDirty = False
                End If
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

#End Region

#Region " RescheduleAppointmentsInMassVM Property "

    Private m_RescheduleAppointmentsInMassVM As RescheduleAppointmentsInMass

    ''' <summary>
    '''  RescheduleAppointmentsInMassVM Control property 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RescheduleAppointmentsInMassVM() As RescheduleAppointmentsInMass
        Get
            Return m_RescheduleAppointmentsInMassVM
        End Get
        Set(value As RescheduleAppointmentsInMass)
            m_RescheduleAppointmentsInMassVM = value
            RaisePropertyChanged("RescheduleAppointmentsInMassVM")
        End Set
    End Property

#End Region

#Region " IsRescheduleAppointmentsInMassPopupVisible Property "

    Private m_IsRescheduleAppointmentsInMassPopupVisible As Boolean
    ''' <summary>
    ''' Set True when a mass reschedule starts. The completed and cancelled handlers set it False.
    ''' </summary>
    Public Property IsRescheduleAppointmentsInMassPopupVisible() As Boolean
        Get
            Return m_IsRescheduleAppointmentsInMassPopupVisible
        End Get
        Set(value As Boolean)
            m_IsRescheduleAppointmentsInMassPopupVisible = value
            RaisePropertyChanged("IsRescheduleAppointmentsInMassPopupVisible")
        End Set
    End Property

#End Region

#Region " IsRescheduleInMassPrintPreviewPopupVisible Property "

    Private m_IsRescheduleInMassPrintPreviewPopupVisible As Boolean
    Public Property IsRescheduleInMassPrintPreviewPopupVisible() As Boolean
        Get
            Return m_IsRescheduleInMassPrintPreviewPopupVisible
        End Get
        Set(value As Boolean)
            m_IsRescheduleInMassPrintPreviewPopupVisible = value

            ' Closing also hides the print preview held by the mass reschedule view model, when
            ' one exists. Opening leaves that preview's own flag untouched.
            If Not value AndAlso RescheduleAppointmentsInMassVM IsNot Nothing AndAlso RescheduleAppointmentsInMassVM.RescheduleInMassPrintPreview IsNot Nothing Then
                RescheduleAppointmentsInMassVM.RescheduleInMassPrintPreview.ShowPopup = value
            End If

            RaisePropertyChanged("IsRescheduleInMassPrintPreviewPopupVisible")
        End Set
    End Property

#End Region

#Region " IsSelectFamilyPopupVisible Property "

    Private m_IsSelectFamilyPopupVisible As Boolean
    ''' <summary>
    ''' Opened by OnSelectFamily. Closed when a family is picked or the search is cancelled.
    ''' </summary>
    Public Property IsSelectFamilyPopupVisible() As Boolean
        Get
            Return m_IsSelectFamilyPopupVisible
        End Get
        Set(value As Boolean)
            m_IsSelectFamilyPopupVisible = value
            RaisePropertyChanged("IsSelectFamilyPopupVisible")
        End Set
    End Property

#End Region

#Region "ShowAppointmentsActionQuickLinkMenuItems"
    ''' <summary>
    ''' Show the Appointments Quick Link Actions Bar Menu Items if a family appointment is selected.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowAppointmentsActionQuickLinkMenuItems() As Boolean
        Get
            ' The appointment quick links show only in Day view, and only when the selection holds
            ' at least one family or calendar appointment.
            If ViewMode = CalendarViewMode.Day AndAlso SelectedEvents IsNot Nothing Then
                Return SelectedEvents.Any(Function(_SE) _SE.EventType = CalendarEventType.FamilyAppointment OrElse _SE.EventType = CalendarEventType.CalendarAppointment)
            Else
                Return False
            End If
        End Get
    End Property

#End Region


#Region "ShowClassesActionQuickLinkMenuItems"
    ''' <summary>
    ''' Show the Classes Quick Link Actions Bar Menu Items if a class appointment is selected.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowClassesActionQuickLinkMenuItems() As Boolean
        Get
            ' Same rule as the appointment links, matched on class events.
            If ViewMode = CalendarViewMode.Day AndAlso SelectedEvents IsNot Nothing Then
                Return SelectedEvents.Any(Function(_SE) _SE.EventType = CalendarEventType.CalendarClass)
            Else
                Return False
            End If
        End Get
    End Property

#End Region

#Region "ShowStaffMeetingsActionQuickLinkMenuItems"
    ''' <summary>
    ''' Show the Staff Meetings Quick Link Actions Bar Menu Items if a staff meeting appointment is selected.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowStaffMeetingsActionQuickLinkMenuItems() As Boolean
        Get
            ' Same rule, matched on meeting events.
            If ViewMode = CalendarViewMode.Day AndAlso SelectedEvents IsNot Nothing Then
                Return SelectedEvents.Any(Function(_SE) _SE.EventType = CalendarEventType.Meeting)
            Else
                Return False
            End If
        End Get
    End Property

#End Region

#Region " AppUserCalendarCriteria Property "
    Private m_AppUserCalendarCriteria As Model.AppUserCalendarCriteria = Nothing
    ''' <summary>
    ''' save the AppUser's last calendar criteria
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppUserCalendarCriteria() As Model.AppUserCalendarCriteria
        Get
            Return m_AppUserCalendarCriteria
        End Get
        Set(value As Model.AppUserCalendarCriteria)
            m_AppUserCalendarCriteria = value
        End Set
    End Property
#End Region

#End Region

#Region " ModifyTimeSlotCommand "
    Public ReadOnly Property ModifyTimeSlotCommand() As ICommand
        Get
            ' A new RelayCommand is returned on each read. The parameter must be the list of
            ' selected time slot event IDs.
            Return New RelayCommand(AddressOf OnOpenModifyTimeSlotDetails)
        End Get
    End Property

    Protected Overridable Sub OnOpenModifyTimeSlotDetails(Value As Object)

        ' The parameter is cast to List(Of Integer). Nothing passes through as Nothing, while any
        ' other type raises a cast error.
        Dim selectedEventIds As List(Of Integer) = CType(Value, List(Of Integer))
        If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM
        EditMasterCalendarSlotDetailsVM = New EditMasterCalendarSlotDetails(selectedEventIds)
        ' The popup shares this view model's MessageBoxVM, so its prompts appear in the calendar's
        ' message box.
        EditMasterCalendarSlotDetailsVM.MessageBoxVM = MessageBoxVM
        AddHandler EditMasterCalendarSlotDetailsVM.EditMasterCalendarSlotDetailsCancelled, AddressOf OnEditMasterCalendarSlotCancelled
        AddHandler EditMasterCalendarSlotDetailsVM.EditMasterCalendarSlotDetailsSaveClicked, AddressOf OnEditMasterCalendarSlotDetailsSaved
        EditMasterCalendarSlotDetailsVM.ShowPopup = True
        IsEditMasterCalendarSlotDetailsVisible = True
        ' Reset on open. OnEditMasterCalendarSlotCancelled refreshes the calendar only if a save
        ' sets this flag while the popup is open.
        m_IsMasterCalendarSlotDetailsAreModified = False
    End Sub

#End Region

#Region " AddMasterCalendarSlotCommand "

    ''' <summary>
    ''' Command for Add Master Calendar Slot
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AddMasterCalendarSlotCommand() As ICommand
        Get
            ' CanCreateTimeSlot decides whether the command can run. UpdateSelectedDate raises its
            ' change so the button re-evaluates when the date moves.
            Return New RelayCommand(AddressOf OnOpenAddMasterCalendarSlot, Function() CanCreateTimeSlot)
        End Get
    End Property

    Public ReadOnly Property CanCreateTimeSlot() As Boolean

        Get

            ' A slot can be added only when the user's selected clinic location has a start date
            ' and a calendar date is selected. A selected date one day before the location start
            ' returns False, and the start day itself returns True.
            If (Model.AppUser.SelectedClinicLocation IsNot Nothing AndAlso Model.AppUser.SelectedClinicLocation.StartDate.HasValue AndAlso SelectedDate.HasValue) Then

                Return (Model.AppUser.SelectedClinicLocation.StartDate.Value <= SelectedDate.Value)

            Else

                Return False

            End If


        End Get
    End Property

    Protected Overridable Sub OnOpenAddMasterCalendarSlot(value As Object)
        ' Both the clinic and a selected date are needed, because the new slot view model is built
        ' for that clinic and day.
        If ActiveContextClinic IsNot Nothing AndAlso SelectedDate.HasValue Then
            AddMasterCalendarSlotVM = New AddMasterCalendarSlot(ActiveContextClinic.ID, SelectedDate.Value)
            AddMasterCalendarSlotVM.MessageBoxVM = MessageBoxVM
            AddMasterCalendarSlotVM.ShowPopup = True
            ' The cancel and save handlers hide the popup. Save also reloads the calendar data.
            AddHandler AddMasterCalendarSlotVM.AddMasterCalendarSlotCancelled, AddressOf OnAddMasterCalendarSlotCancelled
            AddHandler AddMasterCalendarSlotVM.AddMasterCalendarSlotSaved, AddressOf OnAddMasterCalendarSlotSaved
            IsAddMasterCalendarSlotVisible = True
        End If
    End Sub

#End Region

#Region " CalendarEventViewDetailsCommand"
    Public ReadOnly Property CalendarEventViewDetailsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCalendarEventViewDetails)
        End Get
    End Property

    Protected Overridable Sub OnCalendarEventViewDetails(Value As Object)
        If (Value IsNot Nothing) Then
            ' Narrows the selection to this one event so the reschedule and detail handlers work
            ' on it alone. The Object is placed into an ICalendarEvent array, which casts it at
            ' run time.
            Me.SelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)(New ICalendarEvent() {Value}.ToList)
            OpenCalendarEventDetails(Value)

            ' For a family appointment, OpenCalendarEventDetails has just created
            ' ManageAppointmentsVM through PerformFamilyReschedule. That call must come first, or
            ' ProcessRescheduleAppointment has no view model to act on.
            If (CType(Value, ICalendarEvent).EventType = CalendarEventType.FamilyAppointment) Then
                ManageAppointmentsVM.ProcessRescheduleAppointment(Nothing)
            End If
        End If
    End Sub
#End Region

#Region " CalendarEventCancelCommand "

    Public ReadOnly Property CalendarEventCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCalendarEventCancel)
        End Get
    End Property

    Protected Overridable Sub OnCalendarEventCancel(Value As Object)
        If (Value IsNot Nothing) Then
            ' The cancel handlers below read SelectedEvents, so replacing the selection first
            ' makes them cancel only this event.
            Me.SelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)(New ICalendarEvent() {Value}.ToList)

            ' Dispatch by event type. Other event types fall through with no action.
            If (CType(Value, ICalendarEvent).EventType = CalendarEventType.FamilyAppointment) Then
                OnCancelAppointment(Value)
            ElseIf (CType(Value, ICalendarEvent).EventType = CalendarEventType.CalendarClass) Then
                OnCancelNutritionEducationClass(Value)

            ElseIf (CType(Value, ICalendarEvent).EventType = CalendarEventType.Meeting) Then
                OnCancelStaffEvent(Value)

            End If
        End If
    End Sub

#End Region


#Region " Family Information Commands "

    ''' <summary>
    ''' Command to go to family information.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CalendarEventNavigateToFamilyInformationCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCalendarEventNavigateToFamilyInformation)
        End Get
    End Property

    Protected Overridable Sub OnCalendarEventNavigateToFamilyInformation(Value As Object)
        If (Value IsNot Nothing) Then

            ' Narrows the selection to the clicked event before navigating.
            Me.SelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)(New ICalendarEvent() {Value}.ToList)

            If (CType(Value, ICalendarEvent).EventType = CalendarEventType.FamilyAppointment) Then

                ' The published events run in this order: initialize navigation, make the family
                ' current, end the page loading state, then navigate.
                EventAggregatorservice.EventService.GetEvent(Of InitializeNavigationManager).Publish(True)

                ' The family ID is taken from the GroupingID of the event's first appointment.
                ' First throws if the event has no appointments.
                Dim selectedFamilyID = CType(Value, FamilyAppointmentEvent).Appointments.First.GroupingID
                Dim navigateFamily = Model.Family.GetFamily(selectedFamilyID)
                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentFamilyEvent).Publish(navigateFamily)
                EventAggregatorservice.EventService.GetEvent(Of PageLoading).Publish(False)

                ' Starts from "FamilyView" and switches to the first child view of the
                ' "Certification" left menu item when that item exists and has children.
                Dim defaultCertPage = "FamilyView"
                If ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems IsNot Nothing Then

                    Dim certTab = ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems.Where(Function(x) x.LinkText = "Certification").FirstOrDefault

                    If certTab IsNot Nothing AndAlso certTab.Children.Count > 0 Then
                        defaultCertPage = certTab.Children(0).View

                    End If
                End If

                EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(defaultCertPage)

            End If

        End If
    End Sub

#End Region

#Region "SaveActiveContext"

    ''' <summary>
    ''' Save Active Context 
    ''' We are always only working with Family from the master calendar in a ClinicDefaultTaskContext
    ''' </summary>
    ''' <param name="CommandParameter">Not Used</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnSaveActiveContextCommand(CommandParameter As Object)

        ' Without an active task context there is nothing to save.
        If ActiveTaskContext Is Nothing Then Return

        'call base save so we can make sure everything is copied properly if we already save ourselves.
        ' - If it turns out we dont need to do this then add a proeprty value in the IMasterCalendarSearchEngine 
        '   interface to tell us who is the Lead Task so we know to execute the save
        '   on the child view model.
        SaveActiveContext(Me)
    End Sub

#End Region

#Region "LoadActiveContext"

    ''' <summary>
    ''' Load Active Context - Opening the Master Calendar for a Family shuold use this OnLoadActiveContextCommand Method
    ''' We will pass in the Task Context with the family attached.... (Since we may know this before actually opening the view)
    ''' </summary>
    ''' <param name="CommandParameter">value to be used to load active context</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoadActiveContextCommand(CommandParameter As Object)
        ' The base load runs first. Only a ClinicCalendarTaskContext parameter then re-runs
        ' Initialize, which resets the message box, the family selector, the show options and the
        ' search.
        MyBase.OnLoadActiveContextCommand(CommandParameter)

        If CommandParameter Is Nothing Then Return

        If TypeOf CommandParameter Is ClinicCalendarTaskContext Then

            Dim taskContext = CType(CommandParameter, ClinicCalendarTaskContext)
            If taskContext IsNot Nothing Then

                Initialize(taskContext)

            End If

        End If

    End Sub

#End Region

#Region "Constructors"
    Public Sub New()
        ' Starts from the default appointment context. Nothing for the clinic lets the task
        ' manager choose it.
        MyBase.New(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicDefaultAppointmentTaskContext, Nothing))
        ' Without a family, the user's saved criteria for the current clinic are read and applied
        ' before Initialize. The first search then uses the saved show options.
        If ActiveTaskContext.SelectedFamily Is Nothing Then
            AppUserCalendarCriteria = Model.DataServicesFactory.GetAppointmentDataService.GetAppUserCalendarCriteria(Model.AppUser.LoggedInUser, Model.Clinic.Current.ID)
            UpdateCalendarCriteria()
        End If
        Initialize(ActiveTaskContext)
    End Sub

    Public Sub New(Clinic As Model.Clinic)
        ' Builds the default appointment context for the given clinic. Saved user criteria are not
        ' loaded on this path.
        MyBase.New(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicDefaultAppointmentTaskContext, Clinic))
        Initialize(ActiveTaskContext)
    End Sub

    ''' <summary>
    ''' ClinicMasterCalendarVM default constructor. Instantiate all the ClinicMasterCalendarVM property and pass the default 
    ''' calendar view 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(_CalendarTaskContext As ClinicCalendarTaskContext)
        ' Uses the context as given, for example one that already carries a family.
        MyBase.New(_CalendarTaskContext)

        Initialize(_CalendarTaskContext)
    End Sub

    Private Sub Initialize(_CalendarTaskContext As ClinicCalendarTaskContext)
        'Instantiate Messagebox control and set it in each child VM
        MessageBoxVM = New MessageBoxVM

        ' get ClinicMasterCalendar, calendar search type(AppointmentDefault by default)
        If _CalendarTaskContext.Clinic.DefaultHoursOfOperation IsNot Nothing AndAlso _CalendarTaskContext.Clinic.DefaultHoursOfOperation.Count > 0 Then
            m_SelectedDateDefaultDisplayTime = _CalendarTaskContext.Clinic.DefaultHoursOfOperation.OrderBy(Function(_T) _T.StartTime).First.StartTime
        End If

        ' Sets the time the day view opens at.
        DisplayTime = m_SelectedDateDefaultDisplayTime

        ' Listens for ShowAddParticipant published through the event aggregator, which opens the
        ' Add Participant popup.
        EventAggregatorservice.EventService.GetEvent(Of ShowAddParticipant).Subscribe(AddressOf OnAddParticipant)

        SelectFamilyVM = New SelectFamily()
        ' Handlers are attached to the backing field right after the property setter has stored
        ' the new instance.
        AddHandler m_SelectFamilyVM.FamilySelected, AddressOf OnFamilySelected
        AddHandler m_SelectFamilyVM.Cancelled, AddressOf OnSelectFamilyCancelled

        ' Check if selected family
        InitializeSelectedFamily(_CalendarTaskContext)
        ' Sets the three show flags from the context's criteria type before searching.
        UpdateShowDataOptionsBasedOnActiveTaskContext()
        ListenforErrorChanges = True
        ' Runs the first search with the current search criteria.
        OnSearch(SearchCriteria)
        HelpLink = Help.Clinic_Master_Calendar
    End Sub

    ''' <summary>
    ''' When the task context carries a family, select it and show the appointment availability search panel.
    ''' </summary>
    ''' <param name="_ClinicTaskContext"></param>
    ''' <remarks></remarks>
    Private Sub InitializeSelectedFamily(_ClinicTaskContext As ClinicCalendarTaskContext)
        ' Only a context that carries a family changes anything here.
        If _ClinicTaskContext.SelectedFamily IsNot Nothing Then
            m_SelectedFamily = _ClinicTaskContext.SelectedFamily
            ' Passing the family to the availability panel lets it build the family's appointment
            ' type filter, which is checked next.
            AppointmentAvailabilitySearchPanel.SelectedFamily = m_SelectedFamily

            ' An empty or missing filter posts a status message. The panel is opened anyway.
            If AppointmentAvailabilitySearchPanel.AppointmentTypesFilterForFamily Is Nothing OrElse AppointmentAvailabilitySearchPanel.AppointmentTypesFilterForFamily.Count = 0 Then
                PostStatusMessage("No appointments are needed at this time.")
            End If

            ' Opens the appointment availability search panel through the same path as its
            ' command.
            OnAppointmentAvailabilitySearchMakeVisible(Nothing)
        End If
    End Sub

    Public Overrides Sub Unload()
        ' Criteria are saved only when no family is selected, so a calendar opened for a family
        ' does not overwrite the user's stored show options.
        If m_SelectedFamily Is Nothing Then SaveAppUserCalendarCriteria()
        MyBase.Unload()
    End Sub

    Protected Overrides Sub ReInitialize()
        ' The base reset runs first, then this class clears its own state and searches again.
        MyBase.ReInitialize()

        Dim taskContext As ClinicCalendarTaskContext = ActiveTaskContext

        MessageBoxVM = New MessageBoxVM
        ' The week layout follows the active clinic's first day of week.
        FirstDayOfWeek = ActiveContextClinic.WeekStartsOn

        EventAggregatorservice.EventService.GetEvent(Of ShowAddParticipant).Subscribe(AddressOf OnAddParticipant)

        SelectFamilyVM = New SelectFamily()
        AddHandler m_SelectFamilyVM.FamilySelected, AddressOf OnFamilySelected
        AddHandler m_SelectFamilyVM.Cancelled, AddressOf OnSelectFamilyCancelled

        ' Clearing these lazily built fields makes their getters build fresh panels on the next
        ' read.
        m_ScheduledAppointmentSearchPanel = Nothing
        m_ScheduledNutritionEducationClassSearchPanel = Nothing
        m_InvokedNewFamilyFromManageAppointments = False
        m_SearchPanelTitle = "Search"
        m_Errors = Nothing
        m_NewFamily = Nothing
        m_AddParticipant = Nothing
        ' Dropping the restoration point means Refresh no longer returns to a context saved before
        ' an earlier panel search.
        m_ActiveTaskContextRestorationPointOnRefresh = Nothing
        m_ActiveContextClinic = Nothing
        m_IsManageAppointmentsVisible = False
        m_IsNewFamilyVisible = False
        m_ManageAppointments = Nothing
        m_AttendanceAndIssuance = Nothing
        m_IsSearchPanelVisible = False
        m_IsSearchPanelExpanded = False
        m_ShowAppointments = False
        m_ShowNutritionEducationClasses = False
        m_ShowStaffEvents = False
        m_StaffEventDetailsVisible = False
        m_StaffEventDetails = Nothing
        m_IsAddParticipantPopupVisible = False
        m_IsAddParticipantDuplicateSearchResultsPopupVisible = False
        m_IsManageAppointmentsPendingListConfirmationPopupVisible = False
        m_IsQuickAppointmentsPendingListConfirmationPopupVisible = False
        m_IsCalendarFutureAppointmentCancelPopupVisible = False
        m_IsManageAppointmentsFutureAppointmentCancelPopupVisible = False
        m_IsNewFamilyDuplicateSearchResultsPopupVisible = False
        m_IsManageAppointmentsDuplicateAppointmentsPopupVisible = False
        m_IsQuickAppointmentsDuplicateAppointmentsPopupVisible = False
        m_SelectedAppointmentIDs = New List(Of Integer)
        m_CalendarCancelFutureAppointments = Nothing
        m_SelectedClassIDs = New List(Of Integer)
        m_NutritionEducationClass = Nothing
        ' Clearing the family here makes the check below pass, so the saved user criteria are
        ' applied again.
        m_SelectedFamily = Nothing
        m_AppointmentAvailabilitySearchPanel = Nothing
        m_IsSelectFamilyPopupVisible = False

        ' Sets the show flags from the reset context before the saved criteria may override them.
        UpdateShowDataOptionsBasedOnActiveTaskContext()
        RaisePropertyChanged()

        ' Reapplies AppUserCalendarCriteria when one is loaded, which may switch to the context
        ' matching the saved show options.
        If m_SelectedFamily Is Nothing Then UpdateCalendarCriteria()

        OnSearch(SearchCriteria)
    End Sub

#End Region

#Region " Show Or Hide Popups "

    Private Sub OnUpdateSelectedFamily(Family As Model.Family)
        ' Stores the family without raising FamilySelected or a property change.
        m_SelectedFamily = Family
    End Sub

    Public Sub OnShowOrHideDuplicateAppointments(CallingType As String, ShowOrHideOption As Boolean)
        ' Callers identify themselves with "ManageAppointments" or
        ' "ClinicMasterCalendarAppointmentAvailabilitySearchPanel". Any other string changes no
        ' flag but still raises the change notices.
        If CallingType = "ManageAppointments" Then
            m_IsManageAppointmentsDuplicateAppointmentsPopupVisible = ShowOrHideOption
            ' The ManageAppointments path reads the nested view models without checks, so they
            ' must exist when that caller raises the event.
            ManageAppointmentsVM.AvailabilitySearch.QuickAppointmentSchedulingVM.ManageDuplicateAppointmentsVM.ShowPopup = ShowOrHideOption
        ElseIf CallingType = "ClinicMasterCalendarAppointmentAvailabilitySearchPanel" Then
            m_IsQuickAppointmentsDuplicateAppointmentsPopupVisible = ShowOrHideOption
            ' The availability panel path sets ShowPopup only when the quick scheduling and
            ' duplicate view models both exist. The flag is set regardless.
            If AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM IsNot Nothing AndAlso AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.ManageDuplicateAppointmentsVM IsNot Nothing Then
                AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.ManageDuplicateAppointmentsVM.ShowPopup = ShowOrHideOption
            End If
        End If

        ' Raising DuplicateAppointments as well makes the popup rebind to the child that matches
        ' the flag just changed.
        RaisePropertyChanged("IsDuplicateAppointmentsPopupVisible", "DuplicateAppointments")
    End Sub

    Public Sub OnShowOrHideManagePendingListAppointmentsConfirmation(CallingType As String, ShowOrHideOption As Boolean)
        If CallingType = "ManageAppointments" Then
            m_IsManageAppointmentsPendingListConfirmationPopupVisible = ShowOrHideOption
            ' On this path the ShowPopup of the pending list confirmation itself is set.
            ManageAppointmentsVM.AvailabilitySearch.QuickAppointmentSchedulingVM.PendingListConfirmation.ShowPopup = ShowOrHideOption
        ElseIf CallingType = "ClinicMasterCalendarAppointmentAvailabilitySearchPanel" Then
            m_IsQuickAppointmentsPendingListConfirmationPopupVisible = ShowOrHideOption
            ' On the availability panel path, the ShowPopup being set belongs to the quick
            ' scheduling view model.
            AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.ShowPopup = ShowOrHideOption
        End If

        ' The combined visibility and the source-dependent confirmation view model are raised
        ' together.
        RaisePropertyChanged("IsPendingListppointmentConfirmationPopupVisible", "PendingListAppointmentsConfirmation")
    End Sub

    Public Sub OnAvailabilitySearchPanelReloaded()
        ' Handler for the panel's Reloaded event.
        RaisePropertyChanged("AppointmentAvailabilitySearchPanel")
    End Sub

    Public Sub OnShowOrHideCancelFutureAppointments(CallingType As String, ShowOrHideOption As Boolean)
        ' "ClinicMasterCalendar" is the caller for the calendar's own cancel flow.
        ' OnCancelAppointment sets CalendarCancelFutureAppointments before calling this.
        If CallingType = "ClinicMasterCalendar" Then
            m_IsCalendarFutureAppointmentCancelPopupVisible = ShowOrHideOption
            CalendarCancelFutureAppointments.CancelAppointmentShowPopup = ShowOrHideOption
        ElseIf CallingType = "ManageAppointments" Then
            m_IsManageAppointmentsFutureAppointmentCancelPopupVisible = ShowOrHideOption
            ' The ManageAppointments path reads its CancelFutureAppointmentsVM without a check.
            ManageAppointmentsVM.CancelFutureAppointmentsVM.CancelAppointmentShowPopup = ShowOrHideOption
        End If

        ' CancelFutureAppointmentsVM picks its child by the flags set above, so both names are
        ' raised.
        RaisePropertyChanged("IsCancelFutureAppointmentsPopupVisible", "CancelFutureAppointmentsVM")
    End Sub

    Private Sub OnShowOrHideRescheduleInMassPrintPriview(ShowOrHideOption As Boolean)
        ' Routes the mass reschedule view model's print preview event to the property, whose
        ' setter also hides the preview when closing.
        IsRescheduleInMassPrintPreviewPopupVisible = ShowOrHideOption
    End Sub

    Public Sub OnShowOrHideAddAssetsToAppointment(CallingType As String, ShowOrHideOption As Boolean)
        If CallingType = "ManageAppointments" Then
            ' The ManageAppointments path reads its nested view models without checks.
            m_IsManageAppointmentsAddAssetToAppointmentVisible = ShowOrHideOption
            ManageAppointmentsVM.AvailabilitySearch.QuickAppointmentSchedulingVM.AddAssetsToAppointmentVM.ShowPopup = ShowOrHideOption
        ElseIf CallingType = "ClinicMasterCalendarAppointmentAvailabilitySearchPanel" Then
            ' The flag is set even when the quick scheduling or add assets view model is missing,
            ' and ShowPopup then stays untouched.
            m_IsAppointmentAvailabilitySearchAddAssetToAppointmentVisible = ShowOrHideOption
            If AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM IsNot Nothing AndAlso AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.AddAssetsToAppointmentVM IsNot Nothing Then
                AppointmentAvailabilitySearchPanel.QuickAppointmentSchedulingVM.AddAssetsToAppointmentVM.ShowPopup = ShowOrHideOption
            End If
        End If

        RaisePropertyChanged("IsAddAssetsToAppointmentVisible", "AddAssetsToAppointmentVM")
    End Sub

#End Region

#Region " Search and Refresh Calendar Data "

    ''' <summary>
    ''' Refresh the calendar data, restoring the task context saved before the last search.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshCalendarData()
        ' Validation errors are cleared first so old messages do not survive the reload.
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False

        Dim currentViewMode As CalendarViewMode = ViewMode
        ' In Day view the selected day is kept as the desired date, and UpdateSelectedDate
        ' reselects it once the search completes.
        If ViewMode = CalendarViewMode.Day Then m_DesiredSelectedDate = SelectedDate

        ' A restoration point exists after a panel search. Loading it returns the calendar to the
        ' context that was active before that search.
        If m_ActiveTaskContextRestorationPointOnRefresh IsNot Nothing Then
            LoadActiveContext(m_ActiveTaskContextRestorationPointOnRefresh)
            ' The saved search type is copied onto the active search engine after the context
            ' load.
            CType(ActiveTaskContext.SearchEngine, ClinicMasterCalendarSearchEngine).CalendarSearchType = CType(m_ActiveTaskContextRestorationPointOnRefresh.SearchEngine, ClinicMasterCalendarSearchEngine).CalendarSearchType
        End If

        ' Restores the view mode captured before the context load.
        ViewMode = currentViewMode
        ' With a restoration point, that context also becomes the active one. Otherwise the active
        ' context is used.
        UpdateShowDataOptionsBasedOnActiveTaskContext(m_ActiveTaskContextRestorationPointOnRefresh)
        OnSearch(ActiveTaskContext.SearchCriteria)
    End Sub

    Private Sub RefreshActiveContextCalendarData()
        ' Searches again with the current context and criteria, without restoring any saved
        ' context.
        OnSearch(ActiveTaskContext.SearchCriteria)
    End Sub

    ''' <summary>
    ''' Handles the search clicked on one of the search panels.
    ''' </summary>
    ''' <param name="Criteria">Search criteria entered on the search panel</param>
    ''' <param name="SearchType">Type of the search</param>
    ''' <remarks></remarks>
    Private Sub OnSearchCriteriaChanged(Criteria As MasterCalendarSearchCriteria, SearchType As ClinicMasterCalendarSearchType)
        Dim currentViewMode As CalendarViewMode = ViewMode

        ' Keep a restoration point of the calendar context so it can be restored on refresh
        Select Case CType(ActiveTaskContext.SearchEngine, ClinicMasterCalendarSearchEngine).CalendarSearchType
            Case ClinicMasterCalendarSearchType.DefaultAppointment,
                 ClinicMasterCalendarSearchType.AppointmentAndNutritionEducationClass,
                 ClinicMasterCalendarSearchType.AppointmentAndNutritionEducationClassAndStaffEvent,
                 ClinicMasterCalendarSearchType.NutrionEducationClassOnly,
                 ClinicMasterCalendarSearchType.StaffEventOnly,
                 ClinicMasterCalendarSearchType.NutrionEducationClassAndStaffEvent,
                 ClinicMasterCalendarSearchType.AppointmentAndStaffEvent
                m_ActiveTaskContextRestorationPointOnRefresh = New ClinicCalendarTaskContext
                SaveActiveContext(m_ActiveTaskContextRestorationPointOnRefresh)
        End Select

        ' Collapses the panel so the results have room. The availability case below may expand it
        ' again.
        IsSearchPanelExpanded = False
        ' Stores the new search type on the current search engine before the matching context is
        ' loaded.
        CType(SearchEngine, ClinicMasterCalendarSearchEngine).CalendarSearchType = SearchType

        Select Case SearchType
            Case ClinicMasterCalendarSearchType.AppointmentsAvailability
                LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.SearchClinicMasterCalendarAppointmentsAvailabilityTaskContext, Nothing))

                ' Adopts the panel's family when none is selected yet. Because the panel was just
                ' collapsed, the expanded check is False, so the panel reopens.
                If m_SelectedFamily Is Nothing AndAlso AppointmentAvailabilitySearchPanel.SelectedFamily IsNot Nothing Then
                    m_SelectedFamily = AppointmentAvailabilitySearchPanel.SelectedFamily
                    If Not m_IsSearchPanelExpanded Then IsSearchPanelExpanded = True
                End If

                m_ShowAppointments = True
                m_ShowNutritionEducationClasses = False
                m_ShowStaffEvents = False

            Case ClinicMasterCalendarSearchType.ScheduledAppointment
                LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.SearchClinicMasterCalendarScheduledEventsTaskContext, Nothing))
                m_ShowAppointments = True
                m_ShowNutritionEducationClasses = False
                m_ShowStaffEvents = False
                ' The scheduled appointment, class and staff event searches switch to the DataGrid
                ' view. The availability search and the default case keep the user's current view
                ' mode.
                currentViewMode = CalendarViewMode.DataGrid

            Case ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability
                LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.SearchNutrionEducationClassAvailabilityTaskContext, Nothing))
                m_ShowAppointments = False
                m_ShowNutritionEducationClasses = True
                m_ShowStaffEvents = False
                currentViewMode = CalendarViewMode.DataGrid

            Case ClinicMasterCalendarSearchType.ScheduledStaffEventSearch
                LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.SearchClinicMasterCalendarScheduledStaffEventsTaskContext, Nothing))
                m_ShowAppointments = False
                m_ShowNutritionEducationClasses = False
                m_ShowStaffEvents = True
                ' The staff event search also switches the visible panel to the staff event panel.
                SearchPanelViewMode = CalendarOptions.SearchPanelViewModes.ShowStaffEventSearchPanel
                currentViewMode = CalendarViewMode.DataGrid

            Case Else
                LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicDefaultAppointmentTaskContext, Nothing))
                m_ShowAppointments = True
                m_ShowNutritionEducationClasses = False
                m_ShowStaffEvents = False
        End Select

        ' The fields above were set directly, not through the setters, because the setters would
        ' load another context, search and save criteria.
        RaisePropertyChanged("ShowAppointments", "ShowNutritionEducationClasses", "ShowStaffEvents")

        ' The panel's criteria replace those of the context just loaded, before the view mode and
        ' filter are applied.
        ActiveTaskContext.SearchCriteria = Criteria
        ViewMode = currentViewMode

        Dim calendarFilter As New MasterCalendarFilter

        ' For an availability search, the default subtype filter lists the clinic appointment
        ' types named in the criteria, ordered by DisplayOrder. With criteria IDs 3 and 5, where
        ' type 5 has order 1 and type 3 has order 2, the list is 5 then 3.
        If SearchType = ClinicMasterCalendarSearchType.AppointmentsAvailability Then
            Dim availableEventSubTypeIDs As List(Of Integer) = Criteria.AvailableEventSubTypes.Select(Function(_ST) _ST.ID).ToList

            calendarFilter.FilterByAvailableTimeSlotEventSubType.DefaultSelectedItems = New List(Of CalendarEventSubType)
            calendarFilter.FilterByAvailableTimeSlotEventSubType.DefaultSelectedItems = New List(Of CalendarEventSubType)(ActiveContextClinic.AppointmentTypes.Where(Function(_AT) availableEventSubTypeIDs.Contains(_AT.ID)) _
                                                                                                                        .OrderBy(Function(_AT) _AT.DisplayOrder) _
                                                                                                                        .Select(Function(_AT) New CalendarEventSubType With {.ID = _AT.ID,
                                                                                                                                                                             .Name = _AT.Name,
                                                                                                                                                                             .MinimumTime = _AT.MinimumTime,
                                                                                                                                                                             .DefaultTime = _AT.DefaultTime,
                                                                                                                                                                             .MaximumTime = _AT.MaximumTime,
                                                                                                                                                                             .IncreamentalDuration = _AT.IncreamentalDuration,
                                                                                                                                                                             .EventType = CalendarEventType.CalendarAppointment}))
        End If

        ' A "General Availability" subtype is added to the default list for every search type.
        calendarFilter.FilterByAvailableTimeSlotEventSubType.DefaultSelectedItems.Add(New CalendarEventSubType With {.Name = "General Availability",
                                                                                                                  .Description = "General Availability",
                                                                                                                  .EventType = CalendarEventType.CalendarAppointment,
                                                                                                                  .ShortName = "Asset"})
        ' The new filter replaces the current one before the search runs.
        Filter = calendarFilter

        OnSearch(Criteria)
    End Sub

    Protected Overrides Sub OnSearch(Param As Object)
        ' The parameter is cast to MasterCalendarSearchCriteria and kept as SearchCriteria before
        ' the base search runs.
        SearchCriteria = CType(Param, MasterCalendarSearchCriteria)
        MyBase.OnSearch(SearchCriteria)
    End Sub

    Protected Overrides Sub OnMonthChanged(Param As Object)
        Dim selectedYear As Integer
        Dim selectedMonth As Integer

        ' A DateTime parameter also becomes the desired selected date. Otherwise CurrentYear and
        ' CurrentMonth must have values.
        If Param IsNot Nothing AndAlso TypeOf Param Is DateTime Then
            Dim selectedMonthDate As DateTime = CDate(Param)
            m_DesiredSelectedDate = selectedMonthDate
            selectedYear = selectedMonthDate.Year
            selectedMonth = selectedMonthDate.Month
        Else
            selectedYear = CurrentYear.Value
            selectedMonth = CurrentMonth.Value
        End If

        ' Compares month numbers only, not years. A later month number starts the range 6 days
        ' before its 1st, and other months start on the 1st.
        If selectedMonth > Model.TormevoDate.Month Then
            SearchCriteria.StartDate = New DateTime(selectedYear, selectedMonth, 1).AddDays(-6)
        Else
            SearchCriteria.StartDate = New DateTime(selectedYear, selectedMonth, 1)
        End If

        ' The range ends 6 days after the month's last day, with DaysInMonth handling 28 to 31 day
        ' months. For month 2 of a leap year it ends 6 days after the 29th.
        SearchCriteria.EndDate = New DateTime(selectedYear, selectedMonth, DateTime.DaysInMonth(selectedYear, selectedMonth)).AddDays(6)
        ActiveTaskContext.SearchCriteria = SearchCriteria
        OnSearch(ActiveTaskContext.SearchCriteria)
    End Sub

    Protected Overrides Sub OnSearchCompleted(Param As Object)
        ' Picks the date to select from the new results, then clears the in-progress flag.
        UpdateSelectedDate()
        m_IsSearchInProgress = False
    End Sub

    ''' <summary>
    ''' Select the desired date, or the first day of the searched month with events to show.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateSelectedDate()
        Dim newSelectedDate As DateTime?
        Dim searchType As ClinicMasterCalendarSearchType = CType(SearchEngine, ClinicMasterCalendarSearchEngine).CalendarSearchType
        Dim resourceDay As IResourceDay = Nothing

        If FilteredResult IsNot Nothing Then
            ' The default reference month is the start plus 6 days, which steps over a 6 day
            ' lead-in. A range starting 6 days before the 1st of month 5 gives month 5.
            Dim searchMonth As Integer = SearchCriteria.StartDate.AddDays(6).Month

            Select Case searchType
                Case ClinicMasterCalendarSearchType.ScheduledAppointment,
                     ClinicMasterCalendarSearchType.ScheduledStaffEventSearch,
                     ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability,
                     ClinicMasterCalendarSearchType.AppointmentsAvailability
                    ' These search types use the start date's own month.
                    searchMonth = SearchCriteria.StartDate.Month
            End Select

            ' A desired date inside the search range is tried first, as an exact day that is not
            ' blocked and has content.
            If m_DesiredSelectedDate.HasValue AndAlso SearchCriteria.StartDate <= m_DesiredSelectedDate.Value AndAlso SearchCriteria.EndDate >= m_DesiredSelectedDate.Value Then

                ' The scheduled appointment and class availability searches look for days with
                ' scheduled events. The other types look for days with available time slots.
                If searchType = ClinicMasterCalendarSearchType.ScheduledAppointment OrElse searchType = ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability Then
                    resourceDay = FilteredResult.ResourceDaysWithAllChildren.OrderBy(Function(_RD) _RD.Date) _
                                                                            .FirstOrDefault(Function(_RD) Not _RD.IsBlockedDay AndAlso _RD.Date = m_DesiredSelectedDate.Value AndAlso
                                                                                                          _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0)
                Else
                    resourceDay = FilteredResult.ResourceDaysWithAllChildren.OrderBy(Function(_RD) _RD.Date) _
                                                                            .FirstOrDefault(Function(_RD) Not _RD.IsBlockedDay AndAlso _RD.Date = m_DesiredSelectedDate.Value AndAlso
                                                                                                          _RD.AvailableTimeSlots IsNot Nothing AndAlso _RD.AvailableTimeSlots.Count() > 0)
                End If

                If resourceDay IsNot Nothing Then
                    newSelectedDate = resourceDay.Date
                Else
                    ' When the desired day has nothing, the first qualifying day of the reference
                    ' month is used.
                    If searchType = ClinicMasterCalendarSearchType.ScheduledAppointment OrElse searchType = ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability Then
                        resourceDay = FilteredResult.ResourceDaysWithAllChildren.Where(Function(_RD) _RD.Date.Month = searchMonth) _
                                                                                .OrderBy(Function(_RD) _RD.Date) _
                                                                                .FirstOrDefault(Function(_RD) Not _RD.IsBlockedDay AndAlso _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0)
                    Else
                        resourceDay = FilteredResult.ResourceDaysWithAllChildren.Where(Function(_RD) _RD.Date.Month = searchMonth) _
                                                                                .OrderBy(Function(_RD) _RD.Date) _
                                                                                .FirstOrDefault(Function(_RD) Not _RD.IsBlockedDay AndAlso _RD.AvailableTimeSlots IsNot Nothing AndAlso _RD.AvailableTimeSlots.Count() > 0)
                    End If

                    If resourceDay IsNot Nothing Then
                        newSelectedDate = resourceDay.Date
                    Else
                        ' Failing that, the desired date is selected even though it has nothing to
                        ' show.
                        newSelectedDate = m_DesiredSelectedDate
                    End If
                End If

            Else

                ' With no desired date in range, the first qualifying day of the reference month
                ' is chosen, and the date may stay unset.
                If searchType = ClinicMasterCalendarSearchType.ScheduledAppointment OrElse searchType = ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability Then
                    resourceDay = FilteredResult.ResourceDaysWithAllChildren.Where(Function(_RD) _RD.Date.Month = searchMonth) _
                                                                            .OrderBy(Function(_RD) _RD.Date) _
                                                                            .FirstOrDefault(Function(_RD) Not _RD.IsBlockedDay AndAlso _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0)
                Else
                    resourceDay = FilteredResult.ResourceDaysWithAllChildren.Where(Function(_RD) _RD.Date.Month = searchMonth) _
                                                                            .OrderBy(Function(_RD) _RD.Date) _
                                                                            .FirstOrDefault(Function(_RD) Not _RD.IsBlockedDay AndAlso _RD.AvailableTimeSlots IsNot Nothing AndAlso _RD.AvailableTimeSlots.Count() > 0)
                End If

                If resourceDay IsNot Nothing Then newSelectedDate = resourceDay.Date

            End If

            ' If nothing was chosen and no date is selected yet, today is used when it lies in the
            ' active range. Otherwise the first result day plus 6 is used, and First throws when
            ' the result has no days. With a date already selected, that selection is kept.
            If Not newSelectedDate.HasValue AndAlso Not SelectedDate.HasValue Then
                If ActiveTaskContext IsNot Nothing AndAlso ActiveTaskContext.SearchCriteria IsNot Nothing AndAlso
                   ActiveTaskContext.SearchCriteria.StartDate <= Model.TormevoDate.Today.Date AndAlso
                   ActiveTaskContext.SearchCriteria.EndDate >= Model.TormevoDate.Today.Date Then
                    newSelectedDate = Model.TormevoDate.Today.Date
                Else
                    newSelectedDate = FilteredResult.First.Date.AddDays(6)
                End If
            End If
        End If

        If newSelectedDate.HasValue Then
            SelectedDate = newSelectedDate
            CurrentMonth = newSelectedDate.Value.Month
            CurrentYear = newSelectedDate.Value.Year

            ' The desired date follows the actual selection, but only once a desired date has been
            ' set.
            If m_DesiredSelectedDate.HasValue AndAlso m_DesiredSelectedDate <> newSelectedDate.Value Then m_DesiredSelectedDate = newSelectedDate

            ' CanCreateTimeSlot depends on SelectedDate, so the add slot command is told to
            ' re-check.
            RaisePropertyChanged("CanCreateTimeSlot")
        End If
    End Sub

    ''' <summary>
    ''' Set the show data options from the search criteria type of the task context.
    ''' </summary>
    ''' <param name="TaskContext">Task context to use, the active task context when not passed</param>
    ''' <remarks></remarks>
    Private Sub UpdateShowDataOptionsBasedOnActiveTaskContext(Optional TaskContext As CalendarTaskContextBase = Nothing)
        Dim taskContextToUse As CalendarTaskContextBase = TaskContext

        ' A passed context also becomes the active context. With no argument the active one is
        ' read.
        If taskContextToUse Is Nothing Then
            taskContextToUse = ActiveTaskContext
        Else
            ActiveTaskContext = taskContextToUse
        End If

        ' Maps the criteria type to the three show flags. StaffEventOnlyCriteria and
        ' ScheduledStaffEventSearchCriteria show staff events alone, and an unknown type falls
        ' back to appointments alone.
        Select Case taskContextToUse.CalendarTaskContextOptions.SearchCriteriaType
            Case CalendarOptions.SearchCriterias.DefaultAppointmentSearchCriteria
                m_ShowAppointments = True
                m_ShowNutritionEducationClasses = False
                m_ShowStaffEvents = False
            Case CalendarOptions.SearchCriterias.AppointmentAndNutrionEducationClassCriteria
                m_ShowAppointments = True
                m_ShowNutritionEducationClasses = True
                m_ShowStaffEvents = False
            Case CalendarOptions.SearchCriterias.AppointmentAndStaffEventCriteria
                m_ShowAppointments = True
                m_ShowStaffEvents = True
                m_ShowNutritionEducationClasses = False
            Case CalendarOptions.SearchCriterias.AppointmentAndNutrionEducationClassAndStaffEventCriteria
                m_ShowAppointments = True
                m_ShowStaffEvents = True
                m_ShowNutritionEducationClasses = True
            Case CalendarOptions.SearchCriterias.NutrionEducationClassOnlyCriteria
                m_ShowNutritionEducationClasses = True
                m_ShowAppointments = False
                m_ShowStaffEvents = False
            Case CalendarOptions.SearchCriterias.NutrionEducationClassAndStaffEventCriteria
                m_ShowStaffEvents = True
                m_ShowNutritionEducationClasses = True
                m_ShowAppointments = False
            Case CalendarOptions.SearchCriterias.StaffEventOnlyCriteria
                m_ShowStaffEvents = True
                m_ShowAppointments = False
                m_ShowNutritionEducationClasses = False
            Case CalendarOptions.SearchCriterias.ScheduledStaffEventSearchCriteria
                m_ShowStaffEvents = True
                m_ShowAppointments = False
                m_ShowNutritionEducationClasses = False
            Case Else
                m_ShowAppointments = True
                m_ShowStaffEvents = False
                m_ShowNutritionEducationClasses = False
        End Select

        RaisePropertyChanged("ShowAppointments", "ShowNutritionEducationClasses", "ShowStaffEvents")
    End Sub

    ''' <summary>
    ''' Load the task context that matches the show data options, keeping the current filter, dates and view mode.
    ''' </summary>
    ''' <param name="ExecuteSearch">True to search and save the user's calendar criteria</param>
    ''' <remarks></remarks>
    Private Sub UpdateActiveTaskContextBasedOnShowDataOptions(Optional ExecuteSearch As Boolean = True)
        ' Captures the filter, view mode, selected date and date range before LoadActiveContext
        ' replaces them, so switching data types keeps the user's place.
        Dim currentFilter As CalendarFilterBase = ActiveTaskContext.Filter
        Dim currentViewMode As CalendarViewMode = ViewMode
        Dim currentSelectedDate As DateTime? = SelectedDate
        Dim currentStartDate As DateTime = ActiveTaskContext.SearchCriteria.StartDate
        Dim currentEndDate As DateTime = ActiveTaskContext.SearchCriteria.EndDate

        ' Each of the seven non-empty flag combinations maps to its own context. For example,
        ' appointments with staff events loads ClinicAppointmentAndStaffEventsTaskContext. All
        ' flags False falls to the default appointment context.
        If ShowAppointments AndAlso Not ShowNutritionEducationClasses AndAlso Not ShowStaffEvents Then
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicDefaultAppointmentTaskContext, Nothing))
        ElseIf ShowAppointments AndAlso ShowNutritionEducationClasses AndAlso Not ShowStaffEvents Then
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicAppointmentAndNutritionEducationClassTaskContext, Nothing))
        ElseIf ShowAppointments AndAlso Not ShowNutritionEducationClasses AndAlso ShowStaffEvents Then
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicAppointmentAndStaffEventsTaskContext, Nothing))
        ElseIf Not ShowAppointments AndAlso ShowNutritionEducationClasses AndAlso ShowStaffEvents Then
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicNutritionEducationClassAndStaffEventsTaskContext, Nothing))
        ElseIf Not ShowAppointments AndAlso ShowNutritionEducationClasses AndAlso Not ShowStaffEvents Then
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicNutritionEducationClassOnlyTaskContext, Nothing))
        ElseIf Not ShowAppointments AndAlso Not ShowNutritionEducationClasses AndAlso ShowStaffEvents Then
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicStaffEventsOnlyTaskContext, Nothing))
        ElseIf ShowAppointments AndAlso ShowNutritionEducationClasses AndAlso ShowStaffEvents Then
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicAppointmentAndNutritionEducationClassAndStaffEventsTaskContext, Nothing))
        Else
            LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicDefaultAppointmentTaskContext, Nothing))
        End If

        ' The old filter is kept only when one existed. Otherwise the new context's filter stays.
        If currentFilter IsNot Nothing Then ActiveTaskContext.Filter = currentFilter

        ' Becomes the desired date so UpdateSelectedDate reselects the same day after the search.
        m_DesiredSelectedDate = currentSelectedDate
        ActiveTaskContext.SearchCriteria.StartDate = currentStartDate
        ActiveTaskContext.SearchCriteria.EndDate = currentEndDate
        ViewMode = currentViewMode

        ' UpdateCalendarCriteria passes False to switch context without searching or saving. Other
        ' callers search and then store the show options.
        If ExecuteSearch Then
            OnSearch(ActiveTaskContext.SearchCriteria)
            SaveAppUserCalendarCriteria()
        End If
    End Sub

    Protected Overrides Sub OnHome(Value As Object)
        ' Loads the default context, then ReInitialize resets the state, reapplies the saved
        ' criteria and searches.
        LoadActiveContext(ClinicCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ClinicDefaultAppointmentTaskContext, Nothing))
        ReInitialize()
    End Sub

    Protected Overrides Sub OnRefresh(Value As Object)
        ' Refresh goes back to the restoration point when a panel search saved one.
        RefreshCalendarData()
    End Sub

    Protected Overrides Sub OnSelectedEventsCollectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        MyBase.OnSelectedEventsCollectionChanged(Sender, e)
        ' The quick link menus depend on what is selected, so they are refreshed on every
        ' selection change.
        RaisePropertyChanged("ShowAppointmentsActionQuickLinkMenuItems", "ShowClassesActionQuickLinkMenuItems", "ShowStaffMeetingsActionQuickLinkMenuItems")
    End Sub

    ''' <summary>
    ''' Apply the AppUser's saved calendar criteria to the show data options.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateCalendarCriteria()
        ' Saved flags are written to the fields directly so the setters do not search or save. The
        ' matching context is then loaded without a search.
        If AppUserCalendarCriteria IsNot Nothing Then
            m_ShowAppointments = AppUserCalendarCriteria.ShowAppointments
            m_ShowNutritionEducationClasses = AppUserCalendarCriteria.ShowNutritionEduc
            m_ShowStaffEvents = AppUserCalendarCriteria.ShowStaffEvents
            UpdateActiveTaskContextBasedOnShowDataOptions(False)
            RaisePropertyChanged("ShowAppointments", "ShowNutritionEducationClasses", "ShowStaffEvents")
        End If
    End Sub

    ''' <summary>
    ''' Save the AppUser's calendar criteria and the selected appointment type filters.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveAppUserCalendarCriteria()
        ' Creates a record for the logged-in user and the current clinic when none is loaded yet.
        If AppUserCalendarCriteria Is Nothing Then
            AppUserCalendarCriteria = New Model.AppUserCalendarCriteria With {.AppUserID = Model.AppUser.LoggedInUser.ID,
                                                                              .ClinicID = Model.Clinic.Current.ID}
        End If

        ' The show flags are written only when at least one differs from the record.
        If AppUserCalendarCriteria.ShowAppointments <> ShowAppointments OrElse
           AppUserCalendarCriteria.ShowNutritionEduc <> ShowNutritionEducationClasses OrElse
           AppUserCalendarCriteria.ShowStaffEvents <> ShowStaffEvents Then

            ' When the record has no ID yet, rows stored for this user and clinic are deleted
            ' before the save.
            If AppUserCalendarCriteria.ID = 0 Then Model.DataServicesFactory.GetAppointmentDataService.DeleteAppUserCalendarCriteriaByAppUserID(AppUserCalendarCriteria.AppUserID, AppUserCalendarCriteria.ClinicID)

            AppUserCalendarCriteria.ShowAppointments = ShowAppointments
            AppUserCalendarCriteria.ShowNutritionEduc = ShowNutritionEducationClasses
            AppUserCalendarCriteria.ShowStaffEvents = ShowStaffEvents

            Dim savedCriteriaID As Integer = Model.DataServicesFactory.GetAppointmentDataService.SaveAppUserCalendarCriteriaInformation(AppUserCalendarCriteria)
            ' The ID returned by the save is copied back, so the detail rows built below carry it.
            If AppUserCalendarCriteria.ID <> savedCriteriaID Then AppUserCalendarCriteria.ID = savedCriteriaID
        End If

        ' Filter must be set here. Only items marked Apply become saved details.
        If Filter.FilterByAvailableTimeSlotEventSubType.FilteredItems.Count > 0 Then
            Dim isSameDetails As Boolean = False
            Dim criteriaDetails As New List(Of Model.AppUserCalendarCriteriaDetail)

            For i As Integer = 0 To Filter.FilterByAvailableTimeSlotEventSubType.FilteredItems.Count - 1
                If Filter.FilterByAvailableTimeSlotEventSubType.FilteredItems(i).Apply Then
                    Dim criteriaDetail As New Model.AppUserCalendarCriteriaDetail With {.AppointmentTypeID = Filter.FilterByAvailableTimeSlotEventSubType.FilteredItems(i).Value.ID,
                                                                                        .AppUserCalendarCriteriaID = AppUserCalendarCriteria.ID}
                    ' Items with an ID of zero or below are skipped, and repeated type IDs are
                    ' kept once.
                    If criteriaDetail.AppointmentTypeID > 0 Then
                        If Not criteriaDetails.Any(Function(CC) CC.AppointmentTypeID = criteriaDetail.AppointmentTypeID) Then criteriaDetails.Add(criteriaDetail)
                    End If
                End If
            Next

            ' Compares the stored and new type IDs by count and difference. Stored 2 and 4 against
            ' new 4 and 2 counts as the same, while 2 and 6 does not. When either side is empty,
            ' the lists are treated as different.
            If AppUserCalendarCriteria.AppUserCalendarCriteriaDetails.Any() AndAlso criteriaDetails.Any() Then
                Dim newAppointmentTypeIDs As List(Of Integer) = criteriaDetails.Select(Function(x) x.AppointmentTypeID).ToList
                Dim savedAppointmentTypeIDs As List(Of Integer) = AppUserCalendarCriteria.AppUserCalendarCriteriaDetails.Select(Function(x) x.AppointmentTypeID).ToList

                If savedAppointmentTypeIDs.Count = newAppointmentTypeIDs.Count Then
                    Dim differentAppointmentTypeIDs As List(Of Integer) = savedAppointmentTypeIDs.Except(newAppointmentTypeIDs).ToList
                    isSameDetails = differentAppointmentTypeIDs.Count = 0
                End If
            End If

            ' An empty new list writes nothing, so stored details stay as they are.
            If Not isSameDetails AndAlso criteriaDetails.Any() Then
                Dim savedDetailCount As Integer

                ' Stored details are deleted before the new set is saved.
                If AppUserCalendarCriteria.AppUserCalendarCriteriaDetails.Any() Then
                    Dim deletedDetailCount As Integer = Model.DataServicesFactory.GetAppointmentDataService.DeleteAppUserCalendarCriteriaDetails(AppUserCalendarCriteria)
                End If

                savedDetailCount = Model.DataServicesFactory.GetAppointmentDataService.SaveAppUserCalendarCriteriaDetail(criteriaDetails)
            End If
        End If
    End Sub

#End Region

#Region " RescheduleFamilyCommand "

    Public ReadOnly Property RescheduleFamilyCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnRescheduleFamily)
        End Get
    End Property

    Private Sub OnRescheduleFamily(Value As Object)
        ' No selection and mixed event types each end in an information message.
        If SelectedEvents Is Nothing OrElse SelectedEvents.Count = 0 Then

            ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.AtLeastOneAppointmentRequiredToReschedule, "Information!", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)

        ElseIf Not SelectedEvents.All(Function(_E) _E.EventType = CalendarEventType.FamilyAppointment) Then

            ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.MixedEventsAppointmentRescheduleAction, "Information!", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)

        ElseIf SelectedEvents.Count = 1 AndAlso SelectedEvents(0).EventType = CalendarEventType.FamilyAppointment Then

            PerformFamilyReschedule(CType(SelectedEvents(0), FamilyAppointmentEvent))
            ManageAppointmentsVM.ProcessRescheduleAppointment(Nothing)

        Else

            ' With several family appointment events, their appointments are flattened and
            ' Distinct drops repeated appointment objects before the mass reschedule.
            Dim selectedAppointments As List(Of CalendarAppointment) = (From _SE In SelectedEvents
                                                                        From _A In CType(_SE, FamilyAppointmentEvent).Appointments
                                                                        Select _A).Distinct.ToList

            ' Needs a selected date. The last argument is True when any appointment has a staff
            ' resource.
            RescheduleAppointmentsInMassVM = New RescheduleAppointmentsInMass(ActiveContextClinic.ID,
                                                                              SelectedDate.Value,
                                                                              selectedAppointments.Select(Function(_A) _A.ID).ToList,
                                                                              selectedAppointments.Any(Function(_A) _A.Resources IsNot Nothing AndAlso _A.Resources.Any(Function(_R) _R.ResourceType = CalendarResourceType.Staff)))
            AddHandler RescheduleAppointmentsInMassVM.RescheduleCompleted, AddressOf OnRescheduleAppointmentInMassCompleted
            AddHandler RescheduleAppointmentsInMassVM.ShowOrHidePrintPreview, AddressOf OnShowOrHideRescheduleInMassPrintPriview
            AddHandler RescheduleAppointmentsInMassVM.RescheduleCancelled, AddressOf OnRescheduleAppointmentInMassCancelled
            RescheduleAppointmentsInMassVM.MessageBoxVM = MessageBoxVM
            ' The mass reschedule starts before the popup is shown.
            RescheduleAppointmentsInMassVM.OnRescheduleInMass(Nothing)
            RescheduleAppointmentsInMassVM.ShowPopUp = True
            IsRescheduleAppointmentsInMassPopupVisible = True

        End If
    End Sub

    ''' <summary>
    ''' Open ManageAppointments for the appointments of the selected family appointment event.
    ''' </summary>
    ''' <param name="SelectedFamilyAppointment"></param>
    ''' <remarks></remarks>
    Private Sub PerformFamilyReschedule(SelectedFamilyAppointment As FamilyAppointmentEvent)
        ' Opens ManageAppointments for this event's appointments. Unlike the time slot path, no
        ' family search, new family or FamilySelected handlers are attached, since the family is
        ' already known.
        Dim familyAppointments As List(Of CalendarAppointment) = SelectedFamilyAppointment.Appointments.ToList

        If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM

        ManageAppointmentsVM = New ManageAppointments(Me, familyAppointments)
        AddHandler ManageAppointmentsVM.AppointmentsScheduledOrCancelled, AddressOf OnAppointmentsScheduled
        AddHandler ManageAppointmentsVM.RefreshingCalenderDataAfterCancel, AddressOf OnRefreshingCalenderDataAfterCancel
        AddHandler ManageAppointmentsVM.ShowOrHideManageDuplicateAppointments, AddressOf OnShowOrHideDuplicateAppointments
        AddHandler ManageAppointmentsVM.ShowOrHideCancelFutureAppointments, AddressOf OnShowOrHideCancelFutureAppointments
        AddHandler ManageAppointmentsVM.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnShowOrHideManagePendingListAppointmentsConfirmation
        AddHandler ManageAppointmentsVM.ShowOrHideAddAssetsToAppointment, AddressOf OnShowOrHideAddAssetsToAppointment

        ' Shows the ManageAppointments view and disables the calendar through
        ' IsClinicMasterCalendarEnabled.
        ManageAppointmentsVisible = True
    End Sub

    Private Sub OnRescheduleAppointmentInMassCompleted()
        ' After a completed mass reschedule the popup closes and the calendar reloads, going back
        ' to the restoration point when one exists.
        m_RescheduleAppointmentsInMassVM.ShowPopUp = False
        IsRescheduleAppointmentsInMassPopupVisible = False
        RefreshCalendarData()
    End Sub

    Private Sub OnRescheduleAppointmentInMassCancelled()
        ' Cancelling only closes the popup, with no reload.
        m_RescheduleAppointmentsInMassVM.ShowPopUp = False
        IsRescheduleAppointmentsInMassPopupVisible = False
    End Sub

#End Region

#Region "Refresh"
    ''' <summary>
    ''' Saved by OnNewFamily and used by ShowMasterCalendarControl to restore the keyboard
    ''' navigation mode.
    ''' </summary>
    Private m_CurrrentKeyboardTabNavigationMode As Integer
    ''' <summary>
    ''' True when New Family was opened from ManageAppointments, so closing it returns to
    ''' ManageAppointments.
    ''' </summary>
    Private m_InvokedNewFamilyFromManageAppointments As Boolean = False
    Private m_SearchPanelTitle As String = "Search"
    Private m_Errors As IEnumerable(Of Tuple(Of String, MessageType))
    Private m_NewFamily As ApplicantVM = Nothing
    Private m_AddParticipant As ApplicantControl = Nothing
    ''' <summary>
    ''' Context saved before a panel search. RefreshCalendarData and OnStaffEventsScheduled restore
    ''' it. Nothing until the first such search and after ReInitialize.
    ''' </summary>
    Private m_ActiveTaskContextRestorationPointOnRefresh As ClinicCalendarTaskContext

#Region "Popup Window Visibility Properties"

    Private m_IsManageAppointmentsVisible As Boolean
    Private m_IsNewFamilyVisible As Boolean

#End Region

#End Region

#Region "ManageAppointments"
    Private m_ManageAppointments As ManageAppointments
    Private m_AttendanceAndIssuance As AttendanceAndIssuance
    Private m_AddAssetToAppointmentVM As AddAssetsToAppointment
    Private m_EditMasterCalendarSlotDetailsVM As EditMasterCalendarSlotDetails
    Private m_AddMasterCalendarSlotVM As AddMasterCalendarSlot
    ''' <summary>
    ''' ManageAppointments visible flad, AddEditAppointment popup visibility.
    ''' </summary>
    ''' <value></value>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Public Property ManageAppointmentsVisible() As Boolean
        Get
            Return m_IsManageAppointmentsVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsManageAppointmentsVisible = value
            ' IsClinicMasterCalendarEnabled depends on this flag, so it is raised with both
            ' visibility flags.
            RaisePropertyChanged("NewFamilyVisible", "ManageAppointmentsVisible", "IsClinicMasterCalendarEnabled")
        End Set
    End Property

    Public Property NewFamilyVisible() As Boolean
        Get
            Return m_IsNewFamilyVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsNewFamilyVisible = value
            ' Raises the same three names as ManageAppointmentsVisible.
            RaisePropertyChanged("NewFamilyVisible", "ManageAppointmentsVisible", "IsClinicMasterCalendarEnabled")
        End Set
    End Property

    Public ReadOnly Property IsClinicMasterCalendarEnabled() As Boolean
        Get
            ' The calendar is enabled only while neither ManageAppointments, New Family nor staff
            ' event details is shown.
            Return Not ManageAppointmentsVisible AndAlso Not NewFamilyVisible AndAlso Not StaffEventDetailsVisible
        End Get
    End Property

    Public Property EditMasterCalendarSlotDetailsVM() As EditMasterCalendarSlotDetails
        Get
            Return m_EditMasterCalendarSlotDetailsVM
        End Get
        Set(value As EditMasterCalendarSlotDetails)
            m_EditMasterCalendarSlotDetailsVM = value
            RaisePropertyChanged("EditMasterCalendarSlotDetailsVM")
        End Set
    End Property

    ''' <summary>
    ''' Property field for Add Master Calendar Slot
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AddMasterCalendarSlotVM() As AddMasterCalendarSlot
        Get
            Return m_AddMasterCalendarSlotVM
        End Get
        Set(value As AddMasterCalendarSlot)
            m_AddMasterCalendarSlotVM = value
            RaisePropertyChanged("AddMasterCalendarSlotVM")
        End Set
    End Property

    ''' <summary>
    '''  Exposes ManageAppointmentsVM control per Family 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ManageAppointmentsVM() As ManageAppointments
        Get
            Return m_ManageAppointments
        End Get
        Set
            ' Replacing the view model drops the reference to the previous one. Handlers attached
            ' to the old instance stay on it.
            m_ManageAppointments = Value
            RaisePropertyChanged("ManageAppointmentsVM")
        End Set
    End Property

    Public Property AttendanceAndIssuanceVM() As AttendanceAndIssuance
        Get
            Return m_AttendanceAndIssuance
        End Get
        Set(value As AttendanceAndIssuance)
            ' Set by OpenCalendarEventDetails for a class event, and cleared by ReInitialize
            ' through its field.
            m_AttendanceAndIssuance = value
            RaisePropertyChanged("AttendanceAndIssuanceVM")
        End Set
    End Property

#End Region

#Region "Search - show search criterias property"

    ''' <summary>
    ''' Show or Hide all calendar search criteria.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsSearchPanelVisible As Boolean

    Public Property IsSearchPanelVisible() As Boolean
        Get
            Return m_IsSearchPanelVisible
        End Get

        Set(value As Boolean)
            ' Hides or shows the whole panel area. IsSearchPanelExpanded only collapses or expands
            ' it.
            m_IsSearchPanelVisible = value
            RaisePropertyChanged("IsSearchPanelVisible")
        End Set
    End Property

    Private m_IsSearchPanelExpanded As Boolean

    Public Property IsSearchPanelExpanded() As Boolean
        Get
            Return m_IsSearchPanelExpanded
        End Get

        Set(value As Boolean)
            ' OnSearchCriteriaChanged collapses the panel after a search, and
            ' OnActivateSearchPanel expands it when a panel is chosen.
            m_IsSearchPanelExpanded = value
            RaisePropertyChanged("IsSearchPanelExpanded")
        End Set
    End Property

    ''' <summary>
    ''' Current Search Panel Title
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SearchPanelTitle() As String
        Get
            Return m_SearchPanelTitle
        End Get
        Set(value As String)
            m_SearchPanelTitle = value
            RaisePropertyChanged("SearchPanelTitle")
        End Set
    End Property
#Region "ShowAppointments/NutritionEducationClasses/StaffEvents"

    Private m_ShowAppointments As Boolean

    ''' <summary>
    ''' Flag to indicate that we want to show Family Appointment on the MasterCalendar
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowAppointments() As Boolean
        Get
            Return m_ShowAppointments
        End Get

        Set
            ' The last shown data type cannot be turned off. With only appointments shown, setting
            ' this False returns with no change and no notice.
            If Not Value AndAlso Not m_ShowNutritionEducationClasses AndAlso Not m_ShowStaffEvents Then Return

            m_ShowAppointments = Value
            RaisePropertyChanged("ShowAppointments")
            ' A real change loads the matching context, searches and stores the new show options.
            UpdateActiveTaskContextBasedOnShowDataOptions()
        End Set
    End Property

    Private m_ShowNutritionEducationClasses As Boolean

    ''' <summary>
    ''' Flag to indicate that we want to show Family Nutrition Education On the Master Calendar
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowNutritionEducationClasses() As Boolean
        Get
            Return m_ShowNutritionEducationClasses
        End Get

        Set
            ' Refuses to clear the last shown data type, as in ShowAppointments.
            If Not Value AndAlso Not m_ShowAppointments AndAlso Not m_ShowStaffEvents Then Return

            m_ShowNutritionEducationClasses = Value
            RaisePropertyChanged("ShowNutritionEducationClasses")
            ' Loads the matching context, searches and saves the criteria.
            UpdateActiveTaskContextBasedOnShowDataOptions()
        End Set
    End Property

    Private m_ShowStaffEvents As Boolean

    ''' <summary>
    ''' Flag to indicate that we want to show family Staff Events on the master calendar
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowStaffEvents() As Boolean
        Get
            Return m_ShowStaffEvents
        End Get

        Set
            ' Refuses to clear the last shown data type, as in ShowAppointments.
            If Not Value AndAlso Not m_ShowAppointments AndAlso Not m_ShowNutritionEducationClasses Then Return

            m_ShowStaffEvents = Value
            RaisePropertyChanged("ShowStaffEvents")
            ' Loads the matching context, searches and saves the criteria.
            UpdateActiveTaskContextBasedOnShowDataOptions()
        End Set
    End Property

#End Region

#Region " Search Controls - Available Search Control Commands "

    ''' <summary>
    ''' Command to show the Appointment Availability Search Panel.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AppointmentAvailabilitySearchMakeVisibleCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnAppointmentAvailabilitySearchMakeVisible)
        End Get
    End Property

    Public ReadOnly Property NutritionEducationClassSearchMakeVisibleCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNutritionEducationClassSearchMakeVisible)
        End Get
    End Property

    Public ReadOnly Property AppointmentSearchMakeVisibleCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnAppointmentSearchMakeVisible)
        End Get
    End Property

    Public ReadOnly Property StaffEventSearchMakeVisibleCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnStaffEventSearchMakeVisible)
        End Get
    End Property

    Public ReadOnly Property HideSearchPanelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnHideSearchPanel)
        End Get
    End Property

    Private Sub OnAppointmentAvailabilitySearchMakeVisible(Value As Object)
        ' Each command passes a panel mode and a title to OnActivateSearchPanel.
        OnActivateSearchPanel(CalendarOptions.SearchPanelViewModes.ShowAppointmentAvailabilitySearchPanel, "Search - Appointment Availability")
    End Sub

    Private Sub OnAppointmentSearchMakeVisible(Value As Object)
        OnActivateSearchPanel(CalendarOptions.SearchPanelViewModes.ShowAppointmentSearchPanel, "Search - Scheduled Appointments")
    End Sub

    Private Sub OnStaffEventSearchMakeVisible(Value As Object)
        OnActivateSearchPanel(CalendarOptions.SearchPanelViewModes.ShowStaffEventSearchPanel, "Search - Staff Events")
    End Sub

    Private Sub OnNutritionEducationClassSearchMakeVisible(Value As Object)
        OnActivateSearchPanel(CalendarOptions.SearchPanelViewModes.ShowNutritionEducationClassSearchPanel, "Search - Nutrition Education Class")
    End Sub

    Private Sub OnHideSearchPanel(Value As Object)
        ' ShowNone hides and collapses the panel and clears its title.
        OnActivateSearchPanel(CalendarOptions.SearchPanelViewModes.ShowNone, Nothing)
    End Sub

    Private Sub OnActivateSearchPanel(ViewMode As CalendarOptions.SearchPanelViewModes, Title As String)

        ' Choosing the panel already shown does nothing, so its state and validation are left as
        ' they are. The parameter name hides the ViewMode property inside this method.
        If SearchPanelViewMode = ViewMode Then Return

        Dim Shown As Boolean = ViewMode <> CalendarOptions.SearchPanelViewModes.ShowNone
        SearchPanelViewMode = ViewMode
        IsSearchPanelVisible = Shown
        IsSearchPanelExpanded = Shown
        SearchPanelTitle = Title
        ' Clears old validation messages of every panel and of this view model when switching
        ' panels.
        OnClearSearchPanelValidations()

    End Sub

#End Region

    Protected Overrides Sub OnTimeSlotActivated(Param As Object)

        ' A calendar event starts the scheduling path for the selected available slots. An
        ' EventParameters value opens the details of an existing event.
        If TypeOf Param Is ICalendarEvent Then
            'Instantiate Messagebox control and set it in each child VM
            If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM

            ' Ok We need to ........
            '  Check if all selected avalailbe TimeSlot In the Date Selected
            '- check if the selected available time slot is Default time slot. If its default time slot
            '    - Check if the Resource(Provider/Physician) is unavailable for give time slot duration. 

            ' if the Resource is unavailable
            '    prompt a message for unavailablibilty
            '        - true     : continue showing manage appoointments and select the time slot
            '        - False    : Do not show ManageAppointments time slot selction control 

            '    if Resource is available
            '        - Check if Time Slot event sub-type and Default timeslot event sub-type are same if not exit.
            '         - Check if selected time slot event sub-type available duration is more than need duration.

            ' Show the ManageAppointments control

            ' Holds list of resource days from filtered result
            Dim resourceDaysSameSelectedDay As List(Of IResourceDay) = (From res In Me.FilteredResult.ResourceDaysWithAllChildren
                                                                        Where res.Date = Me.SelectedDate.Value).ToList()


            Dim validAvailableTimeSlots As Boolean = True


            ' Every selected available event must fit inside an available slot of the same
            ' subtype. A failure stops the path with no message and no popup.
            For Each selectedEvent As ICalendarEvent In Me.SelectedAvailableEvents.AsEnumerable()

                ' check if all TimeSlot in sthe s events within the assigned Resource(provider, physician) are different sub-type
                ' If ALL TimeSlots are different sub-types raise a message for user(June 5 2017). 

                Dim availableTimeSlotsInResource As List(Of TimeSlot)

                ' An event whose first resource is a staff member is checked only against that
                ' staff member's slots. Other events are checked against the slots of all
                ' resources that day.
                If (selectedEvent.Resources.Count > 0) AndAlso (selectedEvent.Resources(0).ResourceType = CalendarResourceType.Staff) Then

                    availableTimeSlotsInResource = resourceDaysSameSelectedDay.Where(Function(_R) _R.Resource.ID = selectedEvent.Resources(0).ID).SelectMany(Function(_R) _R.AvailableTimeSlots).ToList()

                Else

                    availableTimeSlotsInResource = resourceDaysSameSelectedDay.SelectMany(Function(_R) _R.AvailableTimeSlots).ToList()

                End If

                ' An event fits when a slot of the same subtype starts at or before it and ends at
                ' or after it. A 09:00 to 09:30 event fits a 08:30 to 10:00 slot, while 09:45 to
                ' 10:15 does not.
                If (Not availableTimeSlotsInResource.Any(Function(_TS) selectedEvent.EventSubType.ID = _TS.EventSubType.ID AndAlso
                                                                          selectedEvent.StartTime >= _TS.StartTime AndAlso selectedEvent.EndTime <= _TS.EndTime)) Then

                    validAvailableTimeSlots = False

                    Exit For

                End If

                ' Keeps only the slots that contain the event. The check above guarantees at least
                ' one.
                availableTimeSlotsInResource = availableTimeSlotsInResource.Where(Function(_TS) selectedEvent.EventSubType.ID = _TS.EventSubType.ID AndAlso
                                                                          selectedEvent.StartTime >= _TS.StartTime AndAlso selectedEvent.EndTime <= _TS.EndTime).ToList()

                ' The event is rejected when all containing slots are of the open access type. One
                ' containing slot of another type is enough to continue.
                If (availableTimeSlotsInResource.All(Function(_TS) _TS.SlotType.Name.Equals(AppointmentModule.TimeSlotType.OpenAccess.StringValue))) Then

                    validAvailableTimeSlots = False

                    Exit For

                End If

            Next

            If validAvailableTimeSlots Then

                ' With several events, overlaps are counted and reported before scheduling.
                If SelectedAvailableEvents.Count > 1 Then

                    ' Events with identical start and end times count once, so copies do not
                    ' report overlaps with themselves.
                    Dim filteredCalendarEvents As IList(Of ICalendarEvent) = FilterCalendarEvents(SelectedAvailableEvents)
                    Dim displayMessages As New SortedList(Of String, Integer)

                    ' holds concurrent appointment
                    ' Let's inform user(June 5 2017)

                    For Each calendarEvent As ICalendarEvent In filteredCalendarEvents

                        Dim concurrentAppointments = FindConflictingEvents(calendarEvent, filteredCalendarEvents)

                        If concurrentAppointments.Any() Then

                            ' Snapshot of the keys recorded before this event. Only those keys are
                            ' incremented, so a period added during this event's own loop is not
                            ' counted again within it.
                            Dim restrict As List(Of String) = displayMessages.Keys.ToList()

                            For i = 0 To concurrentAppointments.Count - 1

                                ' the overlapping period of the two events
                                Dim overlapStartTime As DateTime = If(calendarEvent.StartTime < concurrentAppointments(i).StartTime, concurrentAppointments(i).StartTime, calendarEvent.StartTime)
                                Dim overlapEndTime As DateTime = If(calendarEvent.EndTime < concurrentAppointments(i).EndTime, calendarEvent.EndTime, concurrentAppointments(i).EndTime)

                                ' The key pairs a 24-hour start with the culture's short time for
                                ' the end. SortedList then orders periods by that start text.
                                Dim overlapPeriod As String = overlapStartTime.ToString("HH:mm") + " - " + overlapEndTime.ToString("t")


                                If displayMessages.ContainsKey(overlapPeriod) Then

                                    If Not restrict.Contains(overlapPeriod) Then

                                        displayMessages(overlapPeriod) += 1

                                    End If

                                Else

                                    ' A new overlap starts at 2, because two events share it.
                                    displayMessages.Add(overlapPeriod, 2)

                                End If

                            Next

                        End If

                    Next

                    If displayMessages.Any() Then

                        Dim informationMessage = String.Empty

                        For Each displayMessage As KeyValuePair(Of String, Integer) In displayMessages

                            Dim messageComponent As KeyValuePair(Of String, Integer) = displayMessage
                            ' Any on a string is True once it holds text, so a line break goes
                            ' between entries.
                            If informationMessage.Any() Then
                                informationMessage = informationMessage + vbNewLine
                            End If

                            ' Takes the text before the first "-" as the start, for example
                            ' "14:30". It is shown in the culture's short time format, which for
                            ' US English is "2:30 PM".
                            Dim fromTime As String = displayMessage.Key.Substring(0, displayMessage.Key.IndexOf("-")).Trim()

                            Dim startTime As String = Convert.ToDateTime(fromTime).ToString("t")

                            Dim modifiedDisplayMessage As String = displayMessage.Key.ToString().Replace(fromTime, startTime)

                            informationMessage += String.Format(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.ConcurrentAppointmentMessage2, messageComponent.Value, modifiedDisplayMessage)

                        Next

                        ' Yes opens ManageAppointments through OnConcurrentApptConfirm. No leaves
                        ' the selection unscheduled.
                        ShowMessageBox(String.Concat(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.ConcurrentAppointmentMessage1, vbNewLine, informationMessage, vbNewLine, StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.ConcurrentAppointmentMessage3), StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.ConfirmationTitle,
                                       MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnConcurrentApptConfirm, False)
                    Else

                        ' With no overlaps, ManageAppointments opens at once. Its handlers cover
                        ' scheduling outcomes, family search, new family, cancel refresh and the
                        ' nested popups.
                        ManageAppointmentsVM = New ManageAppointments(Me, SelectedAvailableEvents)
                        AddHandler ManageAppointmentsVM.AppointmentsScheduledOrCancelled, AddressOf OnAppointmentsScheduled
                        AddHandler ManageAppointmentsVM.ShowFamilySearch, AddressOf OnSelectFamily
                        AddHandler ManageAppointmentsVM.ShowNewFamily, AddressOf OnNewFamily
                        AddHandler ManageAppointmentsVM.FamilySelected, AddressOf OnUpdateSelectedFamily
                        AddHandler ManageAppointmentsVM.RefreshingCalenderDataAfterCancel, AddressOf OnRefreshingCalenderDataAfterCancel
                        AddHandler ManageAppointmentsVM.ShowOrHideManageDuplicateAppointments, AddressOf OnShowOrHideDuplicateAppointments
                        AddHandler ManageAppointmentsVM.ShowOrHideCancelFutureAppointments, AddressOf OnShowOrHideCancelFutureAppointments
                        AddHandler ManageAppointmentsVM.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnShowOrHideManagePendingListAppointmentsConfirmation
                        AddHandler ManageAppointmentsVM.ShowOrHideAddAssetsToAppointment, AddressOf OnShowOrHideAddAssetsToAppointment

                        ManageAppointmentsVisible = True

                    End If
                Else

                    ' A single selected event skips the overlap check and opens ManageAppointments
                    ' with the same handlers.
                    ManageAppointmentsVM = New ManageAppointments(Me, SelectedAvailableEvents)
                    AddHandler ManageAppointmentsVM.AppointmentsScheduledOrCancelled, AddressOf OnAppointmentsScheduled
                    AddHandler ManageAppointmentsVM.ShowFamilySearch, AddressOf OnSelectFamily
                    AddHandler ManageAppointmentsVM.ShowNewFamily, AddressOf OnNewFamily
                    AddHandler ManageAppointmentsVM.FamilySelected, AddressOf OnUpdateSelectedFamily
                    AddHandler ManageAppointmentsVM.RefreshingCalenderDataAfterCancel, AddressOf OnRefreshingCalenderDataAfterCancel
                    AddHandler ManageAppointmentsVM.ShowOrHideManageDuplicateAppointments, AddressOf OnShowOrHideDuplicateAppointments
                    AddHandler ManageAppointmentsVM.ShowOrHideCancelFutureAppointments, AddressOf OnShowOrHideCancelFutureAppointments
                    AddHandler ManageAppointmentsVM.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnShowOrHideManagePendingListAppointmentsConfirmation
                    AddHandler ManageAppointmentsVM.ShowOrHideAddAssetsToAppointment, AddressOf OnShowOrHideAddAssetsToAppointment

                    ManageAppointmentsVisible = True
                End If

            End If

        ElseIf TypeOf Param Is EventParameters Then

            ' The command parameter must be an ICalendarEvent, because OpenCalendarEventDetails
            ' casts it.
            Dim id As Object = CType(Param, EventParameters).CommandParameter
            OpenCalendarEventDetails(id)

        End If


    End Sub

#Region " Open Calendar Event Details "

    Private Sub OpenCalendarEventDetails(Param As Object)

        ' Family appointments open ManageAppointments, classes open attendance and issuance, and
        ' meetings open staff event details. Other types do nothing.
        If CType(Param, ICalendarEvent).EventType = CalendarEventType.FamilyAppointment Then

            PerformFamilyReschedule(CType(Param, FamilyAppointmentEvent))

        ElseIf (CType(Param, ICalendarEvent).EventType = CalendarEventType.CalendarClass) Then


            Dim selectedClass As CalendarClass = CType(Param, CalendarClass)
            AttendanceAndIssuanceVM = New AttendanceAndIssuance(selectedClass)

            ' A new message box is shared by this view model and the class popup, so both show
            ' prompts in the same place.
            Dim classMessageBox = New MessageBoxVM()
            MessageBoxVM = classMessageBox
            AttendanceAndIssuanceVM.MessageBoxVM = classMessageBox

            AttendanceAndIssuanceVM.AppPermissionCode = 30016

            ' Written through the backing field, which the property setter above has just filled.
            m_AttendanceAndIssuance.TitleName = selectedClass.Description
            m_AttendanceAndIssuance.ShowPopup = True
            AddHandler AttendanceAndIssuanceVM.EducationClassSaveOrClose, AddressOf OnEducationClassSaveOrClose

        ElseIf (CType(Param, ICalendarEvent).EventType = CalendarEventType.Meeting) Then
            ContinueCreateStaffEvent(CType(Param, Meeting))

        End If

    End Sub

    Private Sub OnAppointmentsScheduled(Outcome As ManageAppointmentsOutcome, DesiredSelectedDate As DateTime?)

        ' Scheduled and both cancel outcomes close ManageAppointments. HasErrors keeps it open and
        ' shows the error summary.
        Select Case Outcome
            Case ManageAppointmentsOutcome.Scheduled
                SelectedAvailableEvents.Clear()
                ' A date supplied by the dialog becomes the desired date, which is applied after
                ' the search.
                If DesiredSelectedDate.HasValue Then m_DesiredSelectedDate = DesiredSelectedDate

                ' Reloads the context, searches and saves the criteria before the family is
                ' cleared.
                UpdateActiveTaskContextBasedOnShowDataOptions()

                SelectedFamily = Nothing
                ' Clears the family in the panel too, so the next availability search starts
                ' without it.
                If AppointmentAvailabilitySearchPanel IsNot Nothing AndAlso AppointmentAvailabilitySearchPanel.SelectedFamily IsNot Nothing Then AppointmentAvailabilitySearchPanel.SelectedFamily = Nothing

                ManageAppointmentsVisible = False
                If m_InvokedNewFamilyFromManageAppointments Then m_InvokedNewFamilyFromManageAppointments = False

            Case ManageAppointmentsOutcome.Cancelled
                If DesiredSelectedDate.HasValue Then m_DesiredSelectedDate = DesiredSelectedDate

                ' Cancelled reloads the active context. CancelledNoRefresh below only clears the
                ' selection and errors.
                ResetAfterCancel(True)
                ManageAppointmentsVisible = False

            Case ManageAppointmentsOutcome.HasErrors
                IsValidationErrorSummaryVisible = True
            Case ManageAppointmentsOutcome.CancelledNoRefresh
                If DesiredSelectedDate.HasValue Then m_DesiredSelectedDate = DesiredSelectedDate

                ResetAfterCancel(False)
                ManageAppointmentsVisible = False

        End Select

    End Sub

    Private Sub OnEducationClassSaveOrClose(DesiredSelectedDate As DateTime?, PostMsg As String)

        ' A message means something changed, so the calendar reloads and then posts it. Nothing
        ' closes the class popup without a reload.
        If PostMsg IsNot Nothing Then
            UpdateActiveTaskContextBasedOnShowDataOptions()
            PostStatusMessage(PostMsg, StatusMessageTypeEnum.Informational)
        End If
    End Sub
    Private Sub OnRefreshingCalenderDataAfterCancel()
        SelectedAvailableEvents.Clear()
        SelectedFamily = Nothing
        ManageAppointmentsVisible = False
        ' Reloads through RefreshCalendarData, which returns to a restoration point when one
        ' exists.
        RefreshCalendarData()
    End Sub

#End Region

#Region " FilterCalendarEvents "

    Private Function FilterCalendarEvents(CalendarEvents As IList(Of ICalendarEvent)) As IList(Of ICalendarEvent)
        Dim SameStartEndDateTime As New List(Of Integer)
        Dim collection As New List(Of ICalendarEvent)

        ' Marks every later event whose start and end equal an earlier one, keeping the first. For
        ' A 9 to 10, B 9 to 10, C 9 to 10 and D 11 to 12, indexes 1 and 2 are marked and A and D
        ' are returned.
        If CalendarEvents.Count > 1 Then

            For i As Integer = 0 To CalendarEvents.Count() - 1

                For j As Integer = i + 1 To CalendarEvents.Count() - 1

                    If CalendarEvents(i).StartTime = CalendarEvents(j).StartTime AndAlso
                                    CalendarEvents(i).EndTime = CalendarEvents(j).EndTime Then

                        SameStartEndDateTime.Add(j)

                    End If

                Next
            Next
        End If

        ' Builds a new list in the original order. A single event comes back alone in a new list.
        For i As Integer = 0 To CalendarEvents.Count() - 1
            If Not SameStartEndDateTime.Contains(i) Then
                collection.Add(CalendarEvents(i))
            End If
        Next

        Return collection

    End Function

#End Region

#Region "FindCalendarEvent Available events"
    Private Function FindConflictingEvents(calendarEvent As ICalendarEvent, EventList As IList(Of ICalendarEvent)) As IList(Of ICalendarEvent)

        'Find the other events in the list that overlap the given event.
        Return (From _itm In EventList
                Where _itm IsNot calendarEvent AndAlso ((_itm.EndTime > calendarEvent.StartTime AndAlso _itm.EndTime < calendarEvent.EndTime) OrElse
                                                        (_itm.StartTime > calendarEvent.StartTime AndAlso _itm.StartTime < calendarEvent.EndTime))
                Select _itm).ToList

    End Function

#End Region

#Region "OnConcurrentApptConfirm"

    Private Sub OnConcurrentApptConfirm(e As MessageBoxButtonPressedEventArgs)

        ' Only Yes opens ManageAppointments with the same handlers as the direct path.
        If e.Result = MessageBoxResult.Yes Then


            ManageAppointmentsVM = New ManageAppointments(Me, SelectedAvailableEvents)
            AddHandler ManageAppointmentsVM.AppointmentsScheduledOrCancelled, AddressOf OnAppointmentsScheduled
            AddHandler ManageAppointmentsVM.ShowFamilySearch, AddressOf OnSelectFamily
            AddHandler ManageAppointmentsVM.ShowNewFamily, AddressOf OnNewFamily
            AddHandler ManageAppointmentsVM.FamilySelected, AddressOf OnUpdateSelectedFamily
            AddHandler ManageAppointmentsVM.RefreshingCalenderDataAfterCancel, AddressOf OnRefreshingCalenderDataAfterCancel
            AddHandler ManageAppointmentsVM.ShowOrHideManageDuplicateAppointments, AddressOf OnShowOrHideDuplicateAppointments
            AddHandler ManageAppointmentsVM.ShowOrHideCancelFutureAppointments, AddressOf OnShowOrHideCancelFutureAppointments
            AddHandler ManageAppointmentsVM.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnShowOrHideManagePendingListAppointmentsConfirmation

            AddHandler ManageAppointmentsVM.ShowOrHideAddAssetsToAppointment, AddressOf OnShowOrHideAddAssetsToAppointment

            ManageAppointmentsVisible = True

        End If

    End Sub

#End Region

    Private Sub ResetAfterCancel(refreshCalendarData As Boolean)
        SelectedAvailableEvents.Clear()
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False

        ' Reloads the active context without returning to a restoration point.
        If refreshCalendarData Then RefreshActiveContextCalendarData()

    End Sub

    ''' <summary>
    ''' Clear control validation error
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub OnClearSearchPanelValidations()

        ' validate each control on panel
        If AppointmentAvailabilitySearchPanel IsNot Nothing Then
            AppointmentAvailabilitySearchPanel.ClearAllValidationErrors()
            AppointmentAvailabilitySearchPanel.IsValidationErrorSummaryVisible = False
            AppointmentAvailabilitySearchPanel.RaisePropertyChanged()
        End If

        If ScheduledAppointmentSearchPanel IsNot Nothing Then
            ScheduledAppointmentSearchPanel.ClearAllValidationErrors()
            ScheduledAppointmentSearchPanel.IsValidationErrorSummaryVisible = False
            AppointmentAvailabilitySearchPanel.RaisePropertyChanged()
        End If

        If NutritionEducationClassSearchPanel IsNot Nothing Then
            NutritionEducationClassSearchPanel.ClearAllValidationErrors()
            NutritionEducationClassSearchPanel.IsValidationErrorSummaryVisible = False
            AppointmentAvailabilitySearchPanel.RaisePropertyChanged()
        End If

        If StaffEventSearchPanel IsNot Nothing Then
            StaffEventSearchPanel.ClearAllValidationErrors()
            StaffEventSearchPanel.IsValidationErrorSummaryVisible = False
            AppointmentAvailabilitySearchPanel.RaisePropertyChanged()
        End If
        ' The calendar's own errors are cleared after the panels' errors.
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
        RaisePropertyChanged()

    End Sub


#Region "StaffEventDetails"

    Private m_StaffEventDetailsVisible As Boolean

    ''' <summary>
    ''' Property to show or hide the StaffEvent Details.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StaffEventDetailsVisible() As Boolean
        Get
            Return m_StaffEventDetailsVisible
        End Get
        Set(ByVal value As Boolean)
            m_StaffEventDetailsVisible = value
            ' IsClinicMasterCalendarEnabled depends on this flag, so both are raised.
            RaisePropertyChanged("StaffEventDetailsVisible", "IsClinicMasterCalendarEnabled")
        End Set
    End Property

    Private m_StaffEventDetails As StaffEventDetails
    ''' <summary>
    ''' Staff event details view model.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StaffEventDetails As StaffEventDetails
        Get
            Return m_StaffEventDetails
        End Get
        Set(ByVal value As StaffEventDetails)
            m_StaffEventDetails = value
            RaisePropertyChanged("StaffEventDetails")
        End Set
    End Property

#End Region

#Region " StaffEventDetailsCommand "
    Public ReadOnly Property StaffEventDetailsCommand() As ICommand
        Get
            ' The command can run only when the user has update access for the code shown.
            Return New RelayCommand(AddressOf OnPreStaffEventCreate, Function() SecurityManager.HasUpdateAccess(30009, True))
        End Get
    End Property

    Private Sub OnPreStaffEventCreate(Value As Object)
        ContinueCreateStaffEvent(Nothing)

    End Sub

    Private Sub ContinueCreateStaffEvent(Meeting As Meeting)
        ' Nothing creates a new staff event, and a Meeting opens that meeting for editing.
        If Meeting Is Nothing Then
            StaffEventDetails = New StaffEventDetails
        Else

            StaffEventDetails = New StaffEventDetails(Meeting)
        End If

        AddHandler StaffEventDetails.AppointmentsScheduledOrCancelled, AddressOf OnStaffEventsScheduled
        AddHandler StaffEventDetails.OnWICStaffSearchClicked, AddressOf OnWICStaffSearchClicked
        StaffEventDetailsVisible = True

        ' Shares the calendar's message box with the details view, creating it if needed.
        If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM
        StaffEventDetails.MessageBoxVM = MessageBoxVM
    End Sub

    ''' <summary>
    ''' Handles event raised by the WIC Staff search list.  Closes the staff search list.
    ''' </summary>
    ''' <param name="IsCompleted"></param>
    ''' <remarks></remarks>
    Private Sub OnWICStaffSearchClicked(IsCompleted As Boolean)
        ' A completed staff search hides the details view, and an unfinished one keeps it shown.
        StaffEventDetailsVisible = Not IsCompleted
    End Sub

    Private Sub OnStaffEventsScheduled(Outcome As ManageAppointmentsOutcome, DesiredSelectedDate As DateTime?)
        ' A supplied date is kept for both outcomes before the view closes.
        If DesiredSelectedDate.HasValue Then m_DesiredSelectedDate = DesiredSelectedDate

        Select Case Outcome
            Case ManageAppointmentsOutcome.Scheduled

                SelectedAvailableEvents.Clear()
                ' Restores the show flags of the restoration point, which also makes that context
                ' active when one exists.
                UpdateShowDataOptionsBasedOnActiveTaskContext(m_ActiveTaskContextRestorationPointOnRefresh)

                ' Staff events are turned on so the new or changed event is visible after the
                ' reload.
                If Not m_ShowStaffEvents Then
                    m_ShowStaffEvents = True
                    RaisePropertyChanged("ShowStaffEvents")
                End If

                ' Loads the matching context, searches and saves the criteria before the view
                ' closes.
                UpdateActiveTaskContextBasedOnShowDataOptions()
                StaffEventDetailsVisible = False

            Case ManageAppointmentsOutcome.Cancelled
                ' A cancel reloads the active context. Other outcomes leave the details view open.
                ResetAfterCancel(True)

                StaffEventDetailsVisible = False

        End Select


    End Sub

#End Region

#Region " Add Participant "

    Private m_IsAddParticipantPopupVisible As Boolean
    Public Property IsAddParticipantPopupVisible() As Boolean
        Get
            Return m_IsAddParticipantPopupVisible
        End Get
        Set
            m_IsAddParticipantPopupVisible = Value
            RaisePropertyChanged("IsAddParticipantPopupVisible")
        End Set
    End Property
#End Region

#End Region

#Region " Cancel Previous Appointment "

#Region " Cancel Appointments "
    Private m_SelectedClassIDs As New List(Of Integer)

    Public ReadOnly Property CancelAppointmentCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelAppointment)
        End Get
    End Property

    Private Sub OnCancelAppointment(Value As Object)

        ' Needs at least one selected event, and all of them must be family appointments.
        If SelectedEvents IsNot Nothing AndAlso SelectedEvents.Count > 0 Then

            If Not SelectedEvents.All(Function(_E) _E.EventType = CalendarEventType.FamilyAppointment) Then

                ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.MixedEventsAppointmentCancelAction, "Information!", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)

            Else

                Dim selectedAppointments As New List(Of Model.Appointment)

                For Each selectedEvent As ICalendarEvent In SelectedEvents
                    Dim appointmentEvent As FamilyAppointmentEvent = CType(selectedEvent, FamilyAppointmentEvent)
                    ' Each calendar appointment is turned into a model appointment through an
                    ' Appointment wrapper.
                    Dim eventAppointments As List(Of Model.Appointment) = appointmentEvent.Appointments.Select(Function(_A) New Appointment(_A, Nothing).AppointmentModel).ToList

                    If eventAppointments IsNot Nothing Then
                        ' add only the appointments not already in the list
                        Dim newAppointments As IEnumerable(Of Model.Appointment) = eventAppointments.Where(Function(_A) Not selectedAppointments.Any(Function(_FA) _FA.ID = _A.ID))
                        If newAppointments IsNot Nothing Then selectedAppointments.AddRange(newAppointments)
                    End If
                Next

                ' Future family appointments found by AppointmentModule go first, followed by the
                ' selected ones, all offered in one cancel popup.
                Dim futureAppointments As List(Of Model.Appointment) = AppointmentModule.FindFutureFamilyAppointments(selectedAppointments, 0)
                Dim appointmentsToCancel As New List(Of Model.Appointment)
                appointmentsToCancel.AddRange(futureAppointments)
                appointmentsToCancel.AddRange(selectedAppointments)

                ' Built with the selected day's date, so a date must be selected.
                CalendarCancelFutureAppointments = New CancelFutureAppointments(appointmentsToCancel, SelectedDate.Value.Date)

                Dim cancelMessageBox As New MessageBoxVM
                ' A new message box is shared by this view model and the cancel popup.
                MessageBoxVM = cancelMessageBox
                CalendarCancelFutureAppointments.MessageBoxVM = cancelMessageBox
                CalendarCancelFutureAppointments.CancelAppointmentShowPopup = True
                AddHandler CalendarCancelFutureAppointments.OnCancelFutureAppointmentSave, AddressOf SaveCancelFutureAppointment
                AddHandler CalendarCancelFutureAppointments.OnCancelFutureAppointmentCancel, AddressOf CancelFutureAppointment

                ' Sets the calendar's cancel flag so CancelFutureAppointmentsVM returns this
                ' popup.
                OnShowOrHideCancelFutureAppointments("ClinicMasterCalendar", True)

            End If

        Else

            ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.AtLeastOneAppointmentRequiredToCancel, "Information!", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)

        End If

    End Sub

#End Region


#Region " Cancel Future Appointment "
    Private m_CalendarCancelFutureAppointments As CancelFutureAppointments
    Public Property CalendarCancelFutureAppointments() As CancelFutureAppointments
        Get
            Return m_CalendarCancelFutureAppointments
        End Get
        Set
            m_CalendarCancelFutureAppointments = Value
            ' CancelFutureAppointmentsVM may return this object, so its change is raised too.
            RaisePropertyChanged("CalendarCancelFutureAppointments", "CancelFutureAppointmentsVM")
        End Set
    End Property

    Public ReadOnly Property CancelFutureAppointmentsVM() As CancelFutureAppointments
        Get
            ' Chooses the popup by flag, calendar first. Nothing is returned when neither is open.
            If m_IsCalendarFutureAppointmentCancelPopupVisible Then
                Return CalendarCancelFutureAppointments
            ElseIf m_IsManageAppointmentsFutureAppointmentCancelPopupVisible Then
                Return Me.ManageAppointmentsVM.CancelFutureAppointmentsVM
            Else
                Return Nothing

            End If

        End Get
    End Property

    Private Sub SaveCancelFutureAppointment()
        Dim SelectedAppointmentList As List(Of Integer) = New List(Of Integer)

        ' Collects the IDs of the rows the user checked. The popup must be the one returned by
        ' CancelFutureAppointmentsVM.
        SelectedAppointmentList = (From Item In Me.CancelFutureAppointmentsVM.Appointments
                                   Where Item.IsSelected
                                   Select Item.ID).ToList

        'Cancel the selected appointments
        Model.AppointmentModule.CancelAppointment(SelectedAppointmentList, CancelFutureAppointmentsVM.SelectedAppointmentCancelReason.ID, True)

        PostStatusMessage(StringTable.Appointment.Scheduling.CancelAppointments.InformationMessages.SaveSuccess)

        'Close Popup
        CancelFutureAppointmentsVM.CancelAppointmentShowPopup = False
        OnShowOrHideCancelFutureAppointments("ClinicMasterCalendar", False)

        'Refresh Calendar Event
        RefreshCalendarData()

    End Sub

    Private Sub CancelFutureAppointment()
        'Close Popup
        OnShowOrHideCancelFutureAppointments("ClinicMasterCalendar", False)

    End Sub
#End Region

#Region "Cancel Staff Event"

    Public ReadOnly Property CancelStaffEventCommand() As ICommand

        Get
            Return New RelayCommand(AddressOf OnCancelStaffEvent)
        End Get

    End Property

    Private Sub OnCancelStaffEvent(Value As Object)
        ' Clears errors recorded under "CancelStaffEvent" before the new attempt.
        ClearValidationErrors("CancelStaffEvent")

        Dim SelectedEventAppointmentList As List(Of Integer) = New List(Of Integer)

        If SelectedEvents IsNot Nothing AndAlso SelectedEvents.Count > 0 Then

            ' Every selected event must be a meeting. A mixed selection gets a message instead of
            ' a prompt.
            If Not SelectedEvents.All(Function(_E) _E.EventType = CalendarEventType.Meeting) Then

                ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.MixedEventsStaffEventCancelAction, "Information!",
                            MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)

            Else

                SelectedEventAppointmentList = (From _Event As ICalendarEvent In SelectedEvents Select _Event.ID).ToList

                If SelectedEventAppointmentList.Count > 0 Then
                    ' The ID list travels with the prompt as its passed parameter and comes back
                    ' in OnCancelStaffEventConfirm.
                    ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.StaffEventCancelActionConfirmation, StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.ConfirmationTitle, MessageBoxButton.YesNo, MessageBoxImage.Information, SelectedEventAppointmentList, AddressOf OnCancelStaffEventConfirm, False, False)
                End If
            End If

        Else

            ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.AtLeastOneStaffEventRequiredToCancel, "Information!", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)

        End If

    End Sub
    Private Sub OnCancelStaffEventConfirm(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' CancelStaffEvents reports success. On failure an error message is shown and nothing
            ' reloads.
            If (Model.AppointmentModule.CancelStaffEvents(CType(e.PassedParameter, List(Of Integer)))) Then

                PostStatusMessage(StringTable.Appointment.Scheduling.CancelAppointments.InformationMessages.SaveSuccessStaffEvent)
                ClearAllValidationErrors()
                IsValidationErrorSummaryVisible = False

                ' Refresh calendar data
                RefreshActiveContextCalendarData()
            Else
                ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.StaffEventCancelActionUnExpectedError, "Error",
                                MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)

            End If

        End If
    End Sub

#End Region

#Region "Cancel NutritionEducationClass"

    Public ReadOnly Property CancelNutritionEducationClassCommand() As ICommand

        Get
            Return New RelayCommand(AddressOf OnCancelNutritionEducationClass)
        End Get

    End Property

    Private Sub OnCancelNutritionEducationClass(Value As Object)

        If SelectedEvents IsNot Nothing AndAlso SelectedEvents.Count > 0 Then

            ' Every selected event must be a class, and only the first ID is used for the cancel.
            If SelectedEvents.All(Function(_E) _E.EventType = CalendarEventType.CalendarClass) Then
                ' Only 1 class can be selected at the time to be cancelled. 

                m_SelectedClassIDs = (From _Event As ICalendarEvent In SelectedEvents Where _Event.EventSubType.EventType = CalendarEventType.CalendarClass Select _Event.ID).ToList

                If m_SelectedClassIDs IsNot Nothing AndAlso m_SelectedClassIDs.Count > 0 Then

                    m_NutritionEducationClass = New Model.NutritionEducationClass
                    ' The class is loaded by ID through a new instance, and the result replaces
                    ' that instance.
                    m_NutritionEducationClass = m_NutritionEducationClass.GetNutritionEducationClass(m_SelectedClassIDs(0))

                    If (m_NutritionEducationClass IsNot Nothing) Then

                        Dim classmodeID As Integer = m_NutritionEducationClass.ctNutritionEducationClassModeID

                        ' Compares with the ID of the Complete mode in the configured class modes.
                        ' FirstOrDefault gives 0 when that mode is not listed.
                        If classmodeID = (From _Item In ConfigurationVM.NutritionEducationClassModes Where _Item.ID = Model.AppointmentModule.NutritionEducationClassMode.Complete Select _Item.ID).FirstOrDefault Then

                            'classmodeID = 3 --> Class is closed

                            ShowMessageBox(String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.CloseClassNotification, m_NutritionEducationClass.NutritionEducationTopic.Subject), "Information!", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)

                        Else

                            'Check to see if the Selected Classes have attendees.
                            Dim applicantsToBeNotified As List(Of Model.NutritionEducationClassAttendee) = (From _item In m_NutritionEducationClass.NutritionEducationClassAttendees Where _item.ctNutritionEducationStatusID <> 5 Select _item).ToList

                            If applicantsToBeNotified IsNot Nothing AndAlso applicantsToBeNotified.Count() > 0 Then

                                ' Each family is listed once, by its first parent or guardian's
                                ' name, and the HashSet drops repeated names.
                                Dim IDs As List(Of Integer) = (From _AttendeeId In applicantsToBeNotified Select _AttendeeId.FamilyID).Distinct.ToList

                                Dim hs As New HashSet(Of String)
                                Dim sb As New System.Text.StringBuilder
                                Dim currentFamilyAttendeesFiltered As List(Of Model.NutritionEducationClassAttendee)
                                Dim attendeeFamily As Model.Family
                                hs.Add(String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.AlreadyClassHasFamilys, m_NutritionEducationClass.NutritionEducationTopic.Subject) + vbNewLine)

                                For Each _attendeeid As Integer In IDs
                                    currentFamilyAttendeesFiltered = (From _item In applicantsToBeNotified Where _item.FamilyID = _attendeeid Select _item).ToList
                                    attendeeFamily = Model.Family.GetFamily(_attendeeid)

                                    hs.Add(attendeeFamily.ParentGuardian1.FullName)

                                Next

                                For Each itm As String In hs
                                    sb.Append(itm + Environment.NewLine)
                                Next

                                ' The message only informs. The class stays scheduled on this
                                ' path.
                                ShowMessageBox(sb.ToString, "Information!", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)


                            Else
                                ' With no blocking attendees the user confirms, and
                                ' OnCancelClassConfirm does the cancel.
                                ShowMessageBox(String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.CancelClassConfirmation, m_NutritionEducationClass.NutritionEducationTopic.Subject),
                                               StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.ConfirmationTitle,
                                               MessageBoxButton.YesNo, MessageBoxImage.Information, AddressOf OnCancelClassConfirm, False)
                            End If

                        End If

                    End If

                End If
            Else
                ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.MixedEventsNutritionEducationClassEventCancelAction, "Information!", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
            End If

        Else

            ShowMessageBox(StringTable.Appointment.Scheduling.ClinicMasterCalendar.InformationMessages.AtLeastOneClassRequiredToCancel, "Information!", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)

        End If

    End Sub

    Private Sub OnCancelClassConfirm(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            'Cancel Selected Class based on Selected ID
            Dim ClassModeId As Model.AppointmentModule.NutritionEducationClassMode = Model.AppointmentModule.NutritionEducationClassMode.Canceled
            ' Sets the first selected class to the Canceled mode.
            Dim _NutritionEducationClass As Model.NutritionEducationClass = NutritionEducationClass.UpdateNutritionEducationClass(m_SelectedClassIDs(0), ClassModeId)
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False

            'Refresh Calendar Event
            RefreshCalendarData()
        End If
        'Remove ID from the List
        m_SelectedClassIDs.Clear()
    End Sub

#Region " NutritionEducationClass Property "

    Private m_NutritionEducationClass As Model.NutritionEducationClass
    ''' <summary>
    ''' Nutrition education class selected for cancellation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NutritionEducationClass() As Model.NutritionEducationClass
        Get
            Return m_NutritionEducationClass
        End Get
        Set
            m_NutritionEducationClass = Value
        End Set
    End Property

#End Region


#End Region

#End Region

#Region "Appointments"

#Region "Search"

    Private Sub OnSelectFamily(Value As Object)

        ' Also allows the online applicant filter in the family search.
        m_SelectFamilyVM.ShowPopup = True
        m_SelectFamilyVM.FamilySearchVM.IsOnlineApplicantOnlyFilterAvailable = True
        IsSelectFamilyPopupVisible = True
        ' Reloads an earlier search so the results shown are current.
        If m_SelectFamilyVM.FamilySearchVM.SearchResults IsNot Nothing AndAlso m_SelectFamilyVM.FamilySearchVM.SearchResults.Count > 0 Then
            m_SelectFamilyVM.ReloadFamilySearch()
        End If


    End Sub
#End Region

#Region "OnFamilySelected"

    ''' <summary>
    ''' When we select a Family, we keep it as the selected family and raise the FamilySelected event.
    ''' </summary>
    ''' <param name="sender">Calling object parameter</param>
    ''' <param name="e">Select Family Event Args Ojbect</param>
    ''' <remarks></remarks>
    Private Sub OnFamilySelected(sender As Object, e As SelectFamiltyEventArgs)
        ' Also handles the New Family save, so a newly saved family becomes selected as well.
        m_SelectedFamily = e.SelectedFamily
        RaiseEvent FamilySelected(m_SelectedFamily)
        ' Closes the family search popup, if it is open.
        If IsSelectFamilyPopupVisible Then IsSelectFamilyPopupVisible = False

    End Sub

#End Region

#Region "OnSelectFamilyCancelled"

    ''' <summary>
    ''' When we cancel the family select, just close the window.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnSelectFamilyCancelled()
        If IsSelectFamilyPopupVisible Then IsSelectFamilyPopupVisible = False
    End Sub

#End Region


#Region "NewFamily and Add Participant"

#Region "  NewFamily Member "

    'NewFamily Handling
    Private Sub OnNewFamily(Value As Object)
        ' Saves the keyboard navigation mode so ShowMasterCalendarControl can restore it when New
        ' Family closes.
        m_CurrrentKeyboardTabNavigationMode = Me.CurrentNavigationMode
        EventAggregatorservice.EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.RequiredFields)

        ' A Boolean parameter records whether ManageAppointments opened this view. Other values
        ' leave the flag as it was.
        If (TypeOf (Value) Is Boolean) Then
            m_InvokedNewFamilyFromManageAppointments = Value
        End If

        NewFamilyVisible = True

        ' Builds a new ApplicantVM on each open. Its save selects the new family through
        ' OnFamilySelected.
        m_NewFamily = New ApplicantVM(Me)
        AddHandler m_NewFamily.ShowClinicMasterCalendar, AddressOf ShowMasterCalendarControl
        AddHandler m_NewFamily.FamilySaveSuccessful, AddressOf OnFamilySelected
        AddHandler m_NewFamily.ApplicantControlVM.OnDuplicateParticipantResultsShowOrHide, AddressOf OnNewFamilyDuplicateParticpantResultsShowOrHide

        RaisePropertyChanged("NewFamily")
    End Sub

    Private Sub OnNewFamilyValidation()
        ' Shows the error summary only while the New Family view has errors.
        If NewFamily.ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False

        End If
    End Sub
#End Region

#Region "AddParticipant"

    Private Sub OnAddParticipant(Value As Object)

        Dim participantFamily As Model.Family = Nothing

        ' A family passed by the event is used and also kept for OnAddParticipantPopupClosed.
        ' Otherwise the selected family is used. One of them must be set, or AllIndividuals fails.
        If Value IsNot Nothing Then
            participantFamily = Value
            m_tempSelectedFamily = participantFamily
        ElseIf m_SelectedFamily IsNot Nothing Then

            participantFamily = m_SelectedFamily

        End If

        Dim existingMembers As ObservableCollection(Of ApplicantListMemberVM)

        existingMembers = New ObservableCollection(Of ApplicantListMemberVM)(participantFamily.AllIndividuals.Select(Function(_Ind) New ApplicantListMemberVM(_Ind)))
        ' Foster families use the overload that also takes the foster flag.
        If participantFamily.IsFoster Then
            m_AddParticipant = New ApplicantControl(participantFamily, existingMembers, participantFamily.IsFoster, participantFamily.PhysicalAddress)
        Else
            m_AddParticipant = New ApplicantControl(participantFamily, existingMembers, participantFamily.PhysicalAddress)
        End If

        IsAddParticipantPopupVisible = True

        If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM

        AddParticipant.MessageBoxVM = MessageBoxVM

        'Show the applicant control.

        m_AddParticipant.ShowPopup = True
        ' OKCommand closes the popup through OnAddParticipantPopupClosed.
        AddHandler m_AddParticipant.OKCommand, AddressOf OnAddParticipantPopupClosed
        AddHandler m_AddParticipant.OnDuplicateParticipantResultsShowOrHide, AddressOf OnAddParticipantDuplicateParticpantResultsShowOrHide
        AddHandler m_AddParticipant.DuplicateParticipantsFoundAndDecidedToNavigateAway, AddressOf OnAddParticipantDuplicateParticipantsFoundAndDecidedToNavigateAway

        RaisePropertyChanged("AddParticipant")
    End Sub

    Private Sub OnAddMasterCalendarSlotCancelled()
        IsAddMasterCalendarSlotVisible = False
    End Sub

    ''' <summary>
    ''' Record has been Saved, Done, next refresh data
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnAddMasterCalendarSlotSaved()
        IsAddMasterCalendarSlotVisible = False
        ' A saved slot reloads the context, searches and saves the criteria.
        UpdateActiveTaskContextBasedOnShowDataOptions()
    End Sub

#Region "IsEditMasterCalendarSlotDetailsAreModified"
    Private m_IsMasterCalendarSlotDetailsAreModified As Boolean
#End Region
    Private Sub OnEditMasterCalendarSlotCancelled()
        IsEditMasterCalendarSlotDetailsVisible = False
        ' A reload happens only if a save occurred while the popup was open. Two saves followed by
        ' a close give one reload.
        If (m_IsMasterCalendarSlotDetailsAreModified) Then

            UpdateActiveTaskContextBasedOnShowDataOptions()
            m_IsMasterCalendarSlotDetailsAreModified = False
        End If
    End Sub

    Private Sub OnEditMasterCalendarSlotDetailsSaved()
        m_IsMasterCalendarSlotDetailsAreModified = True
    End Sub

    Private Sub OnNewFamilyDuplicateParticpantResultsShowOrHide(Show As Boolean)
        ' The combined popup reads this flag to choose the New Family duplicate results.
        m_IsNewFamilyDuplicateSearchResultsPopupVisible = Show
        RaisePropertyChanged("IsParticipantsDuplicateSearchResultsPopupVisible", "ParticipantsDuplicateSearchResults")
    End Sub

    Private Sub OnAddParticipantDuplicateParticpantResultsShowOrHide(Show As Boolean)
        m_IsAddParticipantDuplicateSearchResultsPopupVisible = Show
        RaisePropertyChanged("IsParticipantsDuplicateSearchResultsPopupVisible", "ParticipantsDuplicateSearchResults")
    End Sub

    Private Sub OnAddParticipantDuplicateParticipantsFoundAndDecidedToNavigateAway()
        ' The user chose to leave, so the page is no longer reported dirty.
        Me.PageIsDirty = False

    End Sub

    ''' <summary>
    ''' Show the Master Calendar control by  setting the NewApplicant control visibility to false
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Private Sub ShowMasterCalendarControl(Value As Object)
        NewFamilyVisible = False
        ' Returns to ManageAppointments when it opened New Family. Otherwise the plain calendar is
        ' shown.
        If m_InvokedNewFamilyFromManageAppointments Then
            ManageAppointmentsVisible = True
        Else
            ManageAppointmentsVisible = False

        End If

        ' Normal and InErrorFields are restored as saved. Any other saved mode publishes
        ' RequiredFields.
        Select Case m_CurrrentKeyboardTabNavigationMode
            Case NavigationModes.Normal
                EventAggregatorservice.EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.Normal)
            Case NavigationModes.InErrorFields
                EventAggregatorservice.EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.InErrorFields)
            Case Else
                EventAggregatorservice.EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.RequiredFields)
        End Select

    End Sub

    Private Sub OnAddParticipantPopupClosed()
        Dim participantFamily As Model.Family = Nothing

        ' The selected family takes precedence over the one passed to OnAddParticipant. One of
        ' them must be set.
        If (m_SelectedFamily IsNot Nothing) Then
            participantFamily = m_SelectedFamily
        ElseIf (m_tempSelectedFamily IsNot Nothing) Then
            participantFamily = m_tempSelectedFamily
        End If


        ' Residence proof and voter registration are cleared and saved unless more than one
        ' living member has an open application dated today. Example: with two such
        ' members they are kept; with one or none they are cleared when either is set.
        If Not (participantFamily.LivingIndividuals.Where(Function(_I) _I.Application.ApplicationStatusID = Model.ApplicationStatusType.Open AndAlso
                                                                      _I.Application.ApplicationDate = Model.TormevoDate.Today.Date).Count > 1) Then

            ' An ID of 0 counts as not set, the same as no value.
            Dim hasResidenceProof As Boolean = participantFamily.lkResidenceProofID.HasValue AndAlso participantFamily.lkResidenceProofID.Value > 0
            Dim hasVoterRegistration As Boolean = participantFamily.lkVoterRegistrationID.HasValue AndAlso participantFamily.lkVoterRegistrationID.Value > 0

            If hasResidenceProof Or hasVoterRegistration Then

                participantFamily.VoterRegistration = Nothing
                participantFamily.lkVoterRegistrationID = Nothing
                participantFamily.ResidenceProof = Nothing
                participantFamily.lkResidenceProofID = Nothing

                ' Writes the cleared fields back to storage.
                participantFamily.UpdateFamilyDetailsOnSaveNewParticipants()

            End If

        End If

        ' Raised with the family so listeners can pick up the new participant.
        RaiseEvent FamilySelected(participantFamily)

        IsAddParticipantPopupVisible = False
        ' Hides both the flag and the control's own popup, then tells bindings the control
        ' changed.
        m_AddParticipant.ShowPopup = False
        RaisePropertyChanged("AddParticipant")
    End Sub

#End Region

#End Region
#End Region

#Region " ShowAddParticipant Event "

    ''' <summary>
    ''' Event published to show the Add Participant popup for a family.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ShowAddParticipant
        Inherits CompositePresentationEvent(Of Model.Family)
    End Class

#End Region

End Class
