' Holds the state behind a family's appointments screen. The constructor loads the family's
' scheduled appointments and nutrition education classes in parallel, wraps each one in a detail
' row, and subscribes to that row's reschedule, cancel and video-link events. The two history
' lists are fetched only when their Show flag is first switched on. Cancelling appointments goes
' through a CancelFutureAppointments popup, whose save handler cancels the ticked rows and
' rebuilds the list from the family. Cancelling a class goes through a yes/no message box. Each
' popup gets a fresh MessageBoxVM that it shares with this view model, and navigation is done by
' publishing events on the event aggregator.
Option Strict Off
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Windows.Input

Imports Tormevo.Core.Logging
Imports Tormevo.Framework.UI.Navigation
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Windows
Imports System.ComponentModel
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Composite.Wpf.Regions
Imports System.ComponentModel.DataAnnotations
Imports Tormevo.Framework.DataTransferObject
Imports System.Data.Entity
Imports Tormevo.Framework.Data.Repositories.Interfaces
Imports System.Transactions
Imports Tormevo.Model.Base

Public Class FamilyAppointments

    Inherits ViewModelBase

#Region " Events "

    ''' <summary>
    ''' Each of these events carries a calling-type string and a flag, where True means show and
    ''' False means hide.
    ''' </summary>
    Public Event ShowOrHideManageDuplicateAppointments(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideManagePendingListAppointmentsConfirmation(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideAppointmentCancellationReason(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideCancelFutureAppointments(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)

#End Region

    ''' <summary>
    ''' Takes the family from the navigation manager's current family. The chained constructor runs
    ''' Initialize before HelpLink is set.
    ''' </summary>
    Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
        Me.HelpLink = Help.Family_Appointments
    End Sub
    ''' <summary>
    ''' m_Family must be assigned before Initialize runs, because Initialize, both history loaders
    ''' and every handler below read it.
    ''' </summary>
    Sub New(ByVal familyObj As Family)
        Me.m_Family = familyObj

        Me.Initialize()
    End Sub


#Region " Initialize "

    ''' <summary>
    ''' Fills the appointment and class collections. A collection is created only when its query
    ''' returns at least one item; otherwise it stays Nothing and the matching "no items" message is
    ''' set instead.
    ''' </summary>
    Private Sub Initialize()

        Dim appts As List(Of Model.Appointment) = New List(Of Model.Appointment)
        Dim classes As List(Of NutritionEducationClass) = New List(Of NutritionEducationClass)
        Dim livingIndividuals As List(Of Individual)
        Dim headerDetails As List(Of IndividualHeaderDetails)
        Dim currentIndividual As Individual

        ' Starts with a fresh message box. OnTelehealthGoogleMeetAppointment and
        ' OnCancelAppointment later replace it with one shared by their popup.
        MessageBoxVM = New MessageBoxVM

        '' Get Appointments and Nutrition Education Classes
        '' Execute asychronous database tasks simultaneously
        Me.StartAsynchronousTasksAndWait(
         Sub()
             ' Both lambdas assign the outer locals. The code after the call reads appts and
             ' classes, so it depends on this call having finished both tasks before it returns.
             appts = m_Family.GetScheduledAppointmentsForIndividuals()
         End Sub,
         Sub()
             classes = m_Family.GetScheduledNutritionEducationClassForIndividuals()
         End Sub
        )

        '' Set Appointment Details
        If appts IsNot Nothing AndAlso appts.Count > 0 Then

            ' A new collection replaces any earlier one, so the Appointments property returns a
            ' different instance after this point.
            m_Appointments = New ObservableCollection(Of FamilyAppointmentDetail)

            livingIndividuals = m_Family.LivingIndividuals
            headerDetails = ParticipantServicesNavigationManager.Current.CurrentFamilyAllIndividualHeaderDetails

            ' Walk-in appointments get no row. If every returned appointment is a walk-in, the
            ' collection stays empty and HasAppointments is False. The Single call below throws
            ' when an appointment's IndividualID matches no living individual, or matches more
            ' than one.
            For Each appt As Model.Appointment In appts.Where(Function(_A) Not _A.IsWalkIn)

                '' Link the living individuals and appointments
                currentIndividual = livingIndividuals.Single(Function(_I) _I.ID = appt.IndividualID)
                ' The matching individual is attached to the appointment, so the detail row and
                ' the handlers that later receive this appointment can reach it.
                appt.Individual = currentIndividual

                ' The row gets the header details of all the family's individuals, taken from the
                ' navigation manager, along with its own appointment and individual.
                Dim appointmentDetail As New FamilyAppointmentDetail(appt, currentIndividual, m_Family, headerDetails)
                ' Row actions are routed back to this view model. Rescheduling, cancelling and the
                ' video link are all handled here, not in the row.
                AddHandler appointmentDetail.ReScheduleAppointmentClicked, AddressOf OnReScheduleAppointment
                AddHandler appointmentDetail.CancelAppointmentClicked, AddressOf OnCancelAppointment
                AddHandler appointmentDetail.TelehealthGoogleMeetAppointmentClicked, AddressOf OnTelehealthGoogleMeetAppointment
                Me.m_Appointments.Add(appointmentDetail)
            Next

        Else
            ' This message is only set when the query returned nothing. It is never cleared here.
            Me.m_AlternateAppointmentMessage = "There are no appointments scheduled"
        End If

        '' Set Nutrition Education Class Details
        If classes IsNot Nothing AndAlso classes.Count > 0 Then

            ' Same pattern as the appointments: the collection exists only when at least one class
            ' was returned. Walk-ins are not filtered here because classes have no such check.
            Me.m_NutritionEducationClasses = New ObservableCollection(Of NutritionEducationClassDetail)

            For Each nutritionEducation As NutritionEducationClass In classes

                Dim classDetail As New NutritionEducationClassDetail(nutritionEducation, Me.m_Family)
                ' Cancelling a class row leads to a confirmation box in
                ' OnCancelNutritionEducation, not to an immediate cancellation.
                AddHandler classDetail.CancelNutritionEducationClassClicked, AddressOf OnCancelNutritionEducation
                Me.m_NutritionEducationClasses.Add(classDetail)

            Next

        Else
            Me.m_AlternateNutritionEducationMessage = "There are no nutrition education classes scheduled"
        End If

    End Sub

    ''' <summary>
    ''' Set by OnTelehealthGoogleMeetAppointment each time a video appointment's link is requested.
    ''' The setter raises a change notification so the view rebinds to the new popup.
    ''' </summary>
    Private m_VideoLinkPopup As TelehealthPortalVideoLinkPopup
    Public Property VideoLinkPopup() As TelehealthPortalVideoLinkPopup
        Get
            Return Me.m_VideoLinkPopup
        End Get
        Set(ByVal value As TelehealthPortalVideoLinkPopup)
            Me.m_VideoLinkPopup = value
            MyBase.RaisePropertyChanged("VideoLinkPopup")
        End Set
    End Property

#End Region

#Region " Properties "

    ''' <summary>
    ''' False both before any collection exists and after every row has been removed.
    ''' </summary>
    Public ReadOnly Property HasAppointments As Boolean
        Get
            Return (Me.m_Appointments IsNot Nothing) AndAlso (Me.m_Appointments.Count > 0)
        End Get
    End Property

    Public ReadOnly Property HasNutritionEducationClasses As Boolean
        Get
            Return (Me.m_NutritionEducationClasses IsNot Nothing) AndAlso (Me.m_NutritionEducationClasses.Count > 0)
        End Get
    End Property

    Public ReadOnly Property Appointments As ObservableCollection(Of FamilyAppointmentDetail)
        Get
            Return Me.m_Appointments
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until ShowAppointmentHistory is first set to True. It also stays Nothing if
    ''' the search finds nothing, because GetAppointmentHistory returns Nothing in that case.
    ''' </summary>
    Public ReadOnly Property AppointmentsHistory As List(Of AppointmentHistoryItem)
        Get
            Return Me.m_AppointmentsHistory
        End Get
    End Property

    Public ReadOnly Property NutritionEducationClasses As ObservableCollection(Of NutritionEducationClassDetail)
        Get
            Return Me.m_NutritionEducationClasses
        End Get
    End Property

    ''' <summary>
    ''' Loaded lazily in the same way as AppointmentsHistory, through
    ''' ShowNutritionEducationClassHistory.
    ''' </summary>
    Public ReadOnly Property NutritionEducationClassesHistory As List(Of NutritionEducationClassDetail)
        Get
            Return Me.m_NutritionEducationClassesHistory
        End Get
    End Property

    Public ReadOnly Property AlternateAppointmentMessage As String
        Get
            Return Me.m_AlternateAppointmentMessage
        End Get
    End Property

    Public ReadOnly Property AlternateNutritionEducationMessage As String
        Get
            Return Me.m_AlternateNutritionEducationMessage
        End Get
    End Property

    ''' <summary>
    ''' Replaced by OnCancelAppointment on every cancel request, and read back by
    ''' SaveCancelFutureAppointment when the user saves.
    ''' </summary>
    Private m_CancelFutureAppointmentsVM As CancelFutureAppointments
    Public Property CancelFutureAppointmentsVM As CancelFutureAppointments
        Get
            Return m_CancelFutureAppointmentsVM
        End Get
        Set(ByVal value As CancelFutureAppointments)
            m_CancelFutureAppointmentsVM = value
            Me.RaisePropertyChanged("CancelFutureAppointmentsVM")
        End Set
    End Property

    ''' <summary>
    ''' Setting this raises a change notification so the view can open or close the
    ''' cancellation-reason popup.
    ''' </summary>
    Private m_IsAppointmentCancellationReasonPopupVisible As Boolean
    Public Property IsAppointmentCancellationReasonPopupVisible As Boolean
        Get
            Return m_IsAppointmentCancellationReasonPopupVisible
        End Get
        Set(value As Boolean)
            m_IsAppointmentCancellationReasonPopupVisible = value
            RaisePropertyChanged("IsAppointmentCancellationReasonPopupVisible")
        End Set
    End Property

    ''' <summary>
    ''' A three-state flag. Nothing means the history has never been requested, which is what drives
    ''' the one-time load in the setter.
    ''' </summary>
    Private m_ShowAppointmentHistory As Nullable(Of Boolean)
    Public Property ShowAppointmentHistory As Nullable(Of Boolean)

        Get
            Return Me.m_ShowAppointmentHistory

        End Get
        Set(ByVal value As Nullable(Of Boolean))

            ' The history loads only when the stored flag is still Nothing and the new value is
            ' True. Trace: Nothing to True loads it; a later True to False to True does not
            ' reload. Nothing to False and then False to True also never loads, because the stored
            ' value is no longer Nothing.
            If (Me.m_ShowAppointmentHistory Is Nothing) AndAlso (value IsNot Nothing) AndAlso (value.Value) Then

                ' A second guard so an existing list is never replaced, even if the flag was reset
                ' to Nothing.
                If Me.m_AppointmentsHistory Is Nothing Then
                    Me.m_AppointmentsHistory = Me.GetAppointmentHistory()
                End If

            End If

            Me.m_ShowAppointmentHistory = value

            ' IsWicStaffAvailableForAnyAppointments is computed from the history, so it is
            ' notified together with the list.
            MyBase.RaisePropertyChanged("ShowAppointmentHistory", "AppointmentsHistory", "IsWicStaffAvailableForAnyAppointments")

        End Set

    End Property

    Private m_ShowNutritionEducationClassHistory As Nullable(Of Boolean)
    Public Property ShowNutritionEducationClassHistory As Nullable(Of Boolean)

        Get
            Return Me.m_ShowNutritionEducationClassHistory

        End Get
        Set(ByVal value As Nullable(Of Boolean))

            ' Same one-time load rule as ShowAppointmentHistory, applied to the class history.
            If (Me.m_ShowNutritionEducationClassHistory Is Nothing) AndAlso (value IsNot Nothing) AndAlso (value.Value) Then

                If Me.m_NutritionEducationClassesHistory Is Nothing Then
                    Me.m_NutritionEducationClassesHistory = Me.GetNutritionEducationClassesHistory()
                End If

            End If

            Me.m_ShowNutritionEducationClassHistory = value

            MyBase.RaisePropertyChanged("ShowNutritionEducationClassHistory", "NutritionEducationClassesHistory", "IsWicStaffAvailableForAnyClasses")

        End Set

    End Property

    ''' <summary>
    ''' True only when the history is loaded, is non-empty, and at least one item has
    ''' IsWicStaffNotAvailable set to False. Example: three items with the flag True, True and False
    ''' give True; all three True give False.
    ''' </summary>
    Public ReadOnly Property IsWicStaffAvailableForAnyAppointments As Boolean
        Get
            Return (Me.m_AppointmentsHistory IsNot Nothing) AndAlso (Me.m_AppointmentsHistory.Count > 0) AndAlso (Me.m_AppointmentsHistory.Any(Function(_AH) Not _AH.IsWicStaffNotAvailable))
        End Get
    End Property

    Public ReadOnly Property IsWicStaffAvailableForAnyClasses As Boolean
        Get
            Return (Me.m_NutritionEducationClassesHistory IsNot Nothing) AndAlso (Me.m_NutritionEducationClassesHistory.Count > 0) AndAlso (Me.m_NutritionEducationClassesHistory.Any(Function(_AH) Not _AH.IsWicStaffNotAvailable))
        End Get
    End Property

#End Region

#Region " Commands "

    ''' <summary>
    ''' A new RelayCommand is built on each read. Running it only publishes a navigate-back event.
    ''' </summary>
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns one AppointmentHistoryItem per appointment found, in the order the search returned
    ''' them, or Nothing when there are none.
    ''' </summary>
    Private Function GetAppointmentHistory() As List(Of AppointmentHistoryItem)

        Dim appointmentHistory As List(Of Model.Appointment) = Nothing
        Dim result As List(Of AppointmentHistoryItem) = Nothing

        Dim searchCriteria As New PastAppointmentSearchCriteria

        ' The window runs from one year before TormevoDate to five years after it. The
        ' result is filtered by the five statuses below, so future appointments with those
        ' statuses are included.
        searchCriteria.StartDate = TormevoDate.AddYears(-1)
        searchCriteria.EndDate = TormevoDate.AddYears(5)
        searchCriteria.FamilyID = Me.m_Family.ID
        ' Only these statuses are requested. An appointment in the window with any other status is
        ' left out of the history.
        searchCriteria.AppointmentStatusIDs = New List(Of Integer)
        searchCriteria.AppointmentStatusIDs.Add(AppointmentStatus.Complete)
        searchCriteria.AppointmentStatusIDs.Add(AppointmentStatus.Rescheduled)
        searchCriteria.AppointmentStatusIDs.Add(AppointmentStatus.Pending)
        searchCriteria.AppointmentStatusIDs.Add(AppointmentStatus.Cancelled)
        searchCriteria.AppointmentStatusIDs.Add(AppointmentStatus.NoShow)

        appointmentHistory = AppointmentModule.GetPastAppointments(searchCriteria)

        ' A missing or empty result both give Nothing, never an empty list. AppointmentsHistory
        ' and IsWicStaffAvailableForAnyAppointments handle that case.
        If (appointmentHistory IsNot Nothing) AndAlso (appointmentHistory.Count > 0) Then

            result = New List(Of AppointmentHistoryItem)

            For Each pastAppointment As Model.Appointment In appointmentHistory

                Dim historyItem As New AppointmentHistoryItem(pastAppointment, Me.m_Family)

                result.Add(historyItem)

            Next

        End If

        Return result

    End Function

    ''' <summary>
    ''' Unlike the appointment history, the window ends at TormevoDate.Today and no status filter is
    ''' given, so classes after today are not included.
    ''' </summary>
    Private Function GetNutritionEducationClassesHistory() As List(Of NutritionEducationClassDetail)

        Dim classHistory As List(Of NutritionEducationClass) = Nothing
        Dim result As List(Of NutritionEducationClassDetail) = Nothing

        Dim searchCriteria As New PastNutritionEducationClassSearchCriteria

        searchCriteria.StartDate = TormevoDate.AddYears(-1)
        searchCriteria.EndDate = TormevoDate.Today
        searchCriteria.FamilyID = Me.m_Family.ID

        classHistory = AppointmentModule.GetPastNutritionEducationClasses(searchCriteria)

        ' As with the appointments, Nothing is returned when no class is found.
        If (classHistory IsNot Nothing) AndAlso (classHistory.Count > 0) Then

            result = New List(Of NutritionEducationClassDetail)

            For Each pastClass As NutritionEducationClass In classHistory

                Dim historyItem As New NutritionEducationClassDetail(pastClass, Me.m_Family)

                result.Add(historyItem)

            Next

        End If

        Return result

    End Function
    ''' <summary>
    ''' Sends every listed appointment with exactly the same scheduled date-time and the same clinic
    ''' as the chosen one. Example: two siblings booked together at one clinic for the same time are
    ''' both passed to the scheduling screen; a third booked a minute later, or at another clinic,
    ''' is not.
    ''' </summary>
    Private Sub OnReScheduleAppointment(ByVal AppointmentToBeRescheduled As Model.Appointment)
        ''Rescheduling Appointments
        Dim sameSlotAppointments = m_Appointments.Where(Function(_A) DateTime.Compare(_A.Appointment.ScheduledDate, AppointmentToBeRescheduled.ScheduledDate) = 0 AndAlso _A.Appointment.ClinicID = AppointmentToBeRescheduled.ClinicID).Select(Function(_A) _A.Appointment).ToList()

        ' Navigation happens through the event aggregator. The scheduling view model is built here
        ' with this family and the same-slot appointments.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(
           New NavMgrNavigationPayload With {
                .View = "FamilyQuickAppointmentScheduling",
                .ViewModel = New FamilyQuickAppointmentScheduling(m_Family, sameSlotAppointments, 0)
           }
        )

    End Sub

    Private Sub OnTelehealthGoogleMeetAppointment(SelectedAppointment As Model.Appointment)

        ' String.Contains is case-sensitive, so only a made-type name containing "Video" exactly
        ' as written opens the link popup. Every other type just posts a status message.
        If SelectedAppointment.AppointmentMadeType.Name.Contains("Video") Then
            Me.VideoLinkPopup = New TelehealthPortalVideoLinkPopup(SelectedAppointment)
            ' One MessageBoxVM is given to both this view model and the popup, so messages raised
            ' by the popup appear through this view model's message box.
            Dim MessageBoxVMVideo As New MessageBoxVM

            MessageBoxVM = MessageBoxVMVideo
            VideoLinkPopup.MessageBoxVM = MessageBoxVMVideo

            VideoLinkPopup.ShowPopup = True
            ' The popup's save event is routed to OnSaveGoogleMeetingLink, which stores the link.
            AddHandler VideoLinkPopup.OnTelehealthVideoLinkSave, AddressOf OnSaveGoogleMeetingLink
        Else
            PostStatusMessage("No appointment video link available.")
        End If

    End Sub
    ''' <summary>
    ''' Stores the link and posts a success or failure status based on the returned Boolean.
    ''' </summary>
    Private Sub OnSaveGoogleMeetingLink(NewLink As TelehealthMeetingLink)

        Dim result As Boolean = False
        Try

            result = Tormevo.Model.TelehealthPortalData.InsertTelehealthGoogleMeetLink(NewLink)

            If result = True Then
                Me.PostStatusMessage("The video link was saved successfully.")
            Else
                Me.PostStatusMessage("The video link was saved failed.")
            End If
        Finally

            ' The Finally block clears any cursor override whether the insert succeeds, fails or
            ' throws. An exception still propagates after the cursor is reset.
            System.Windows.Input.Mouse.OverrideCursor = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Offers to cancel the chosen appointment together with every listed appointment on or after
    ''' its scheduled date-time, for any individual and any clinic. Example: cancelling a 10:00
    ''' appointment lists a sibling's 10:00 appointment and all later ones, but none before 10:00.
    ''' </summary>
    Private Sub OnCancelAppointment(ByVal SelectedAppointment As Model.Appointment)
        Me.m_AppointmentToBeCancelled = SelectedAppointment

        Dim lstOfFutureAppointments As List(Of Model.Appointment) = m_Appointments.Where(Function(_A) DateTime.Compare(_A.Appointment.ScheduledDate, Me.m_AppointmentToBeCancelled.ScheduledDate) >= 0).Select(Function(_A) _A.Appointment).ToList()
        ' The appointments the popup can cancel are limited to this list, and the chosen
        ' appointment's date is passed to it.
        CancelFutureAppointmentsVM = New CancelFutureAppointments(lstOfFutureAppointments, Me.m_AppointmentToBeCancelled.ScheduledDate)
        ' As with the video popup, a single new message box is shared by this view model and the
        ' cancel popup.
        Dim agencyMessageBoxVM As New MessageBoxVM
        Me.MessageBoxVM = agencyMessageBoxVM
        CancelFutureAppointmentsVM.MessageBoxVM = agencyMessageBoxVM
        CancelFutureAppointmentsVM.CancelAppointmentShowPopup = True
        ' Save runs the real cancellation and Cancel only closes the popup. A new popup view
        ' model, with new handlers, is built on every cancel request.
        AddHandler CancelFutureAppointmentsVM.OnCancelFutureAppointmentSave, AddressOf SaveCancelFutureAppointment
        AddHandler CancelFutureAppointmentsVM.OnCancelFutureAppointmentCancel, AddressOf OnCancelAppointmentCancel
        ' Both this flag and the popup's own CancelAppointmentShowPopup are set, and
        ' SaveCancelFutureAppointment clears both.
        IsAppointmentCancellationReasonPopupVisible = True

    End Sub
    ''' <summary>
    ''' Cancel Future Appointments
    ''' </summary>
    Private Sub SaveCancelFutureAppointment()

        Dim lstOfAppointments As List(Of Integer) = New List(Of Integer)

        ' Only ticked rows are sent, by their IDs.
        lstOfAppointments = CancelFutureAppointmentsVM.Appointments.Where(Function(_Item) _Item.IsSelected = True).Select(Function(_Item) _Item.ID).ToList()

        ' Reads the reason's ID directly, so a reason must already be selected in the popup. The
        ' ticked IDs are cancelled in a single call.
        Tormevo.Model.AppointmentModule.CancelAppointment(lstOfAppointments, CancelFutureAppointmentsVM.SelectedAppointmentCancelReason.ID, True)
        '' Set the status message, hide the popup and refresh the grid
        Me.PostStatusMessage(StringTable.Appointment.Scheduling.CancelAppointments.InformationMessages.SaveSuccess)
        ' Both visibility flags are cleared so the popup closes before the list is rebuilt.
        IsAppointmentCancellationReasonPopupVisible = False
        m_CancelFutureAppointmentsVM.CancelAppointmentShowPopup = False
        ' The list is reloaded from the family rather than trimmed in place, so rows match the
        ' stored appointments after the cancellation.
        m_Appointments.Clear()
        Dim lstFutureAppointments As List(Of Model.Appointment) = New List(Of Model.Appointment)
        Dim lstHeaderInDetail As List(Of IndividualHeaderDetails)
        Dim objIndividual As Individual
        Dim appointementDetail As FamilyAppointmentDetail
        lstFutureAppointments = m_Family.GetScheduledAppointmentsForIndividuals()
        lstHeaderInDetail = ParticipantServicesNavigationManager.Current.CurrentFamilyAllIndividualHeaderDetails
        Dim lstLivingIndividual As List(Of Individual) = m_Family.LivingIndividuals
        ' If nothing remains, m_Appointments keeps the cleared, empty collection, so
        ' HasAppointments becomes False.
        If lstFutureAppointments IsNot Nothing AndAlso lstFutureAppointments.Count > 0 Then

            ' A new collection replaces the cleared one. The view only picks up the new instance
            ' through the Appointments notification at the end.
            m_Appointments = New ObservableCollection(Of FamilyAppointmentDetail)

            For Each objAppointment As Model.Appointment In lstFutureAppointments
                ' Single throws if an appointment's individual is not among the living
                ' individuals, or matches more than one.
                objIndividual = lstLivingIndividual.Single(Function(_I) _I.ID = objAppointment.IndividualID)
                objAppointment.Individual = objIndividual
                appointementDetail = New FamilyAppointmentDetail(objAppointment, objIndividual, m_Family, lstHeaderInDetail)
                AddHandler appointementDetail.ReScheduleAppointmentClicked, AddressOf OnReScheduleAppointment
                AddHandler appointementDetail.CancelAppointmentClicked, AddressOf OnCancelAppointment
                AddHandler appointementDetail.TelehealthGoogleMeetAppointmentClicked, AddressOf OnTelehealthGoogleMeetAppointment
                Me.m_Appointments.Add(appointementDetail)
            Next
        Else
            ''no appointments
            Me.m_AlternateAppointmentMessage = "There are no appointments scheduled"
        End If

        ' Every property that depends on the appointment list or its message is notified in one
        ' call.
        RaisePropertyChanged("Appointments", "HasAppointments", "AlternateAppointmentMessage", "IsWicStaffAvailableForAnyAppointments")
    End Sub

    ''' <summary>
    ''' On cancel future appointment
    ''' </summary>
    Private Sub OnCancelAppointmentCancel()
        ' Only the reason popup's visibility is cleared. No appointment is cancelled and the list
        ' is left as it is.
        IsAppointmentCancellationReasonPopupVisible = False
    End Sub

    ''' <summary>
    ''' The selected class is passed as the message box parameter, and it comes back to
    ''' OnRemoveAttendeeConfirm as e.PassedParameter.
    ''' </summary>
    Private Sub OnCancelNutritionEducation(ByVal SelectedClass As NutritionEducationClass)
        '' Shows a configurable message from MessageBoxVM and Invokes the OnRemoveAttendeeConfirm function when OK or YES button is pressed
        Me.ShowMessageBox(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.CancelAllFamilyAttendeesConfirmation,
                          "Cancel Confirmation",
                          MessageBoxButton.YesNo,
                          MessageBoxImage.Question,
                          SelectedClass,
                          AddressOf OnRemoveAttendeeConfirm,
                          False,
                          False)
    End Sub

    Private Sub OnRemoveAttendeeConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        Dim statusMessage As String

        ' Only a Yes answer acts. Any other button leaves the class and the list unchanged.
        If e.Result = MessageBoxResult.Yes Then
            Dim selectedClass As NutritionEducationClass = CType(e.PassedParameter, NutritionEducationClass)
            ' The cancellation is made for the whole family by family ID and class ID, not for a
            ' single attendee.
            Dim result As Boolean = NutritionEducationClass.CancelNutritionEducationClassForFamily(m_Family.ID, Nothing, selectedClass.ID)

            If result = True Then
                statusMessage = StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.RemoveAttendeesSuccess
            Else
                statusMessage = StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.RemoveAttendeesFail
            End If

            Me.PostStatusMessage(statusMessage)

            ' The row is found by class ID. Single throws when no row, or more than one row, has
            ' that ID.
            Dim classDetail As NutritionEducationClassDetail = Me.m_NutritionEducationClasses.Single(Function(_NC) _NC.NutritionEducation.ID = selectedClass.ID)

            Me.m_NutritionEducationClasses.Remove(classDetail)

            ' Once the last row is removed, the "no classes" message is set so the view can show
            ' it in place of the empty list.
            If Me.m_NutritionEducationClasses.Count = 0 Then
                Me.m_AlternateNutritionEducationMessage = "There are no nutrition education classes scheduled"
            End If

            MyBase.RaisePropertyChanged("NutritionEducationClasses", "HasNutritionEducationClasses", "AlternateNutritionEducationMessage", "IsWicStaffAvailableForAnyClasses")

        End If
    End Sub

    ''' <summary>
    ''' The command parameter is not used. Publishing a navigate-back event with no payload returns
    ''' to the previous view.
    ''' </summary>
    Private Sub OnCancel(param As Object)

        ' Notifiy the Manager
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' The family whose appointments and classes are shown. It is set once in the constructor.
    ''' </summary>
    Private m_Family As Family
    Private m_Appointments As ObservableCollection(Of FamilyAppointmentDetail)
    Private m_AppointmentsHistory As List(Of AppointmentHistoryItem)
    Private m_NutritionEducationClasses As ObservableCollection(Of NutritionEducationClassDetail)
    Private m_NutritionEducationClassesHistory As List(Of NutritionEducationClassDetail)
    Private m_AlternateAppointmentMessage As String
    Private m_AlternateNutritionEducationMessage As String
    ''' <summary>
    ''' The appointment chosen in OnCancelAppointment. Its scheduled date decides which later
    ''' appointments the cancel popup offers.
    ''' </summary>
    Private m_AppointmentToBeCancelled As Model.Appointment
    Private m_Appointment As Model.Appointment
#End Region

End Class
