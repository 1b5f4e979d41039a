' Shows a set of duplicate appointments and lets the user mark each one to keep or to cancel, then
' acts on those choices when the selection is saved. Each appointment is wrapped in a
' DuplicateAppointment, and the list subscribes to that item's SelectionChanged event. Every
' toggle re-runs onAppointmentSelectionChanged, which decides whether a cancel reason is required.
' On save, the IDs marked for cancel are cancelled through AppointmentModule with the chosen
' reason. The kept IDs are raised in SelectedToKeepDuplicateAppointments, and the popup then
' closes with ClosePopup raised once.
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.Windows.Input

Public Class ManageDuplicateAppointments : Inherits ViewModelBase

#Region "Events"
    Public Event SelectedToKeepDuplicateAppointments(ByVal AppointmentIDs As List(Of Integer))

    Public Event ClosePopup()
#End Region

#Region "Properties"

    ''' <summary>
    ''' Rebuilt in full by LoadDuplicateAppointments, never edited in place, so every item in it is
    ''' wired to onAppointmentSelectionChanged.
    ''' </summary>
    Private m_DuplicateAppointments As List(Of DuplicateAppointment)

    Private m_SelectedAppointmentCancelReason As Lookup.AppointmentCancelReason
    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' True while any item is marked for cancel; only onAppointmentSelectionChanged recomputes it,
    ''' and new items start as kept, so False is correct until a toggle.
    ''' </summary>
    Private m_IsCancellationReasonRequired As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' All wrapped items start as kept, so no cancel reason is required yet.
    ''' </summary>
    Public Sub New(ByVal Appointments As List(Of Appointment))
        LoadDuplicateAppointments(Appointments)
    End Sub

    Public Property DuplicateAppointments As List(Of DuplicateAppointment)
        Get
            Return m_DuplicateAppointments
        End Get
        Set(ByVal value As List(Of DuplicateAppointment))
            If value IsNot Nothing Then
                ' The incoming items are copied into new wrappers built from their
                ' AppointmentModel, so each copy starts as kept whatever flags the incoming item
                ' had.
                LoadDuplicateAppointments(value)
                ' Recomputes the requirement for the rebuilt list, which also clears a reason
                ' error left over from the previous list.
                onAppointmentSelectionChanged()
            End If

            RaisePropertyChanged("DuplicateAppointments")
        End Set
    End Property


    Public Property SelectedAppointmentCancelReason As Lookup.AppointmentCancelReason
        Get
            Return m_SelectedAppointmentCancelReason
        End Get
        Set(ByVal value As Lookup.AppointmentCancelReason)
            m_SelectedAppointmentCancelReason = value

            ' Choosing a reason removes an earlier "reason required" error; leaving it empty only
            ' adds the error while some item is marked for cancel.
            If value IsNot Nothing AndAlso HasError("SelectedAppointmentCancelReason") Then
                ClearValidationErrors("SelectedAppointmentCancelReason")
            End If

            ' Add a validation error if CancelReason should be specified but not found
            If (m_IsCancellationReasonRequired AndAlso value Is Nothing) Then
                AddValidationError("SelectedAppointmentCancelReason", StringTable.Appointment.Scheduling.ValidationErrorMessages.AppointmentCancellationReasonRequired, MessageType.Erratum)
            End If

            UpdateValidationErrorSummary()

            RaisePropertyChanged("SelectedAppointmentCancelReason")
        End Set
    End Property


    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            ' True only on a change from shown to hidden, so ClosePopup is raised just when a
            ' visible popup is closed.
            Dim oldValue = m_ShowPopup AndAlso Not value
            m_ShowPopup = value
            If oldValue Then
                RaiseEvent ClosePopup()
            End If

            RaisePropertyChanged("ShowPopup")

        End Set
    End Property


    Public ReadOnly Property IsCancellationReasonRequired As Boolean
        Get
            Return m_IsCancellationReasonRequired
        End Get
    End Property

    Public ReadOnly Property AppointmentCancelReasons() As IList(Of Lookup.AppointmentCancelReason)
        Get
            ' Keeps only reasons that are both clinic and active; a new filtered list is built on
            ' every read.
            Return ConfigurationVM.AppointmentCancelReasons.Where(Function(_CR) _CR.AppointmentCancelReasonModel.IsClinic AndAlso _CR.AppointmentCancelReasonModel.IsActive).ToList
        End Get
    End Property
#End Region

#Region "Commands"

    Public ReadOnly Property SaveDuplicateAppointmentsSelectionCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnDuplicateAppointmentsSaveSelection))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property

#End Region

#Region "Implementation"

    Private Sub LoadDuplicateAppointments(ByVal Appointments As List(Of Appointment))

        m_DuplicateAppointments = New List(Of DuplicateAppointment)

        For Each appt As Appointment In Appointments
            Dim appointmentVM As New DuplicateAppointment(appt)

            AddHandler appointmentVM.SelectionChanged, AddressOf onAppointmentSelectionChanged

            m_DuplicateAppointments.Add(appointmentVM)
        Next

    End Sub

    Private Sub LoadDuplicateAppointments(ByVal Appointments As List(Of DuplicateAppointment))

        m_DuplicateAppointments = New List(Of DuplicateAppointment)

        For Each appt As DuplicateAppointment In Appointments
            Dim appointmentVM As New DuplicateAppointment(appt)

            AddHandler appointmentVM.SelectionChanged, AddressOf onAppointmentSelectionChanged

            m_DuplicateAppointments.Add(appointmentVM)
        Next

    End Sub

    Private Sub OnDuplicateAppointmentsSaveSelection(ByVal Param As Object)

        ' Any validation error still pending, such as a missing reason added by the setter, makes
        ' the save do nothing.
        If IsValid = True Then

            ' Checked again here because the setter only validates when a reason is assigned, and
            ' the user may never have touched the reason field.
            If IsCancellationReasonRequired AndAlso m_SelectedAppointmentCancelReason Is Nothing Then
                AddValidationError("SelectedAppointmentCancelReason", StringTable.Appointment.Scheduling.ValidationErrorMessages.AppointmentCancellationReasonRequired, MessageType.Erratum)
                RaisePropertyChanged("SelectedAppointmentCancelReason")
                UpdateValidationErrorSummary()
                Exit Sub
            End If

            Dim cancelAppointmentIDs As List(Of Integer) = New List(Of Integer)
            Dim selectedAppointmentIDs As List(Of Integer) = New List(Of Integer)

            ' Get the "selected" appointment IDs
            For Each dupAppointment In DuplicateAppointments
                ' The two flags are always opposites, so each item lands in exactly one list; with
                ' three items and one marked for cancel, that gives one ID to cancel and two to
                ' keep.
                If dupAppointment.IsCancelDuplicateAppointmentSelected Then
                    cancelAppointmentIDs.Add(dupAppointment.ID)
                Else
                    selectedAppointmentIDs.Add(dupAppointment.ID)
                End If
            Next

            If cancelAppointmentIDs.Count > 0 Then
                ' A non-empty cancel list means some item was marked for cancel, which set the
                ' requirement flag, so the check above ensures the reason here is not Nothing.
                AppointmentModule.CancelAppointment(cancelAppointmentIDs, SelectedAppointmentCancelReason.ID, True)
            End If

            If (selectedAppointmentIDs.Count > 0) Then
                RaiseEvent SelectedToKeepDuplicateAppointments(selectedAppointmentIDs)
            End If

            ' ClosePopup is raised once: by the setter if the popup was shown, else here.
            Dim wasShown As Boolean = m_ShowPopup
            ShowPopup = False
            If Not wasShown Then RaiseEvent ClosePopup()
        End If

    End Sub

    Private Sub OnCancel(Param As Object)
        ' Closing without saving cancels nothing and raises no keep event; it uses the same
        ' single-ClosePopup pattern as the save.
        Dim wasShown As Boolean = m_ShowPopup
        ShowPopup = False
        If Not wasShown Then RaiseEvent ClosePopup()

    End Sub

    Private Sub UpdateValidationErrorSummary()
        ' Visibility follows the count of all validation errors, not only the cancel reason error.
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
    End Sub

    Private Sub onAppointmentSelectionChanged()
        ' When nothing is marked for cancel, the stale reason error is removed and the binding is
        ' refreshed, but the chosen reason value is left as it was.
        m_IsCancellationReasonRequired = DuplicateAppointments.Any(Function(_DA) _DA.IsCancelDuplicateAppointmentSelected)
        If Not m_IsCancellationReasonRequired Then
            ClearValidationErrors("SelectedAppointmentCancelReason")
            RaisePropertyChanged("SelectedAppointmentCancelReason")
        End If
        RaisePropertyChanged("IsCancellationReasonRequired")
    End Sub


#End Region

End Class


''' <summary>
''' An appointment with two linked choices, keep and cancel, that tells its owner through
''' SelectionChanged whenever either choice is set.
''' </summary>
Public Class DuplicateAppointment : Inherits Appointment
    Public Event SelectionChanged()

    Private m_IsKeepDuplicateAppointmentSelected As Boolean
    Private m_IsCancelDuplicateAppointmentSelected As Boolean

#Region "Properties"
    Public Property IsKeepDuplicateAppointmentSelected As Boolean
        Get
            Return m_IsKeepDuplicateAppointmentSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsKeepDuplicateAppointmentSelected = value
            ' The two flags are kept opposite, and both property notifications are raised together
            ' so the bound controls stay in step.
            m_IsCancelDuplicateAppointmentSelected = Not value
            RaisePropertyChanged("IsKeepDuplicateAppointmentSelected", "IsCancelDuplicateAppointmentSelected")

            ' Raised on every assignment, even when the value is the same, so the owner recomputes
            ' each time.
            RaiseEvent SelectionChanged()
        End Set
    End Property


    Public Property IsCancelDuplicateAppointmentSelected As Boolean
        Get
            Return m_IsCancelDuplicateAppointmentSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsCancelDuplicateAppointmentSelected = value
            m_IsKeepDuplicateAppointmentSelected = Not value
            RaisePropertyChanged("IsKeepDuplicateAppointmentSelected", "IsCancelDuplicateAppointmentSelected")

            RaiseEvent SelectionChanged()
        End Set
    End Property


    Public ReadOnly Property CanUserkeepOrCancelAppointment As Boolean
        Get
            ' True only when this appointment's clinic is among the clinics where the logged-in
            ' user holds the ManageAllClinicians permission.
            If LoggedInUserClinicIDs.Contains(AppointmentModel.ClinicID) Then
                Return True
            End If
            Return False
        End Get
    End Property


    Private m_LoggedInUserClinicIDs As IList(Of Integer)


    Public ReadOnly Property LoggedInUserClinicIDs As IList(Of Integer)
        Get

            ' Loaded once for each instance and then cached, so each DuplicateAppointment makes
            ' its own single lookup.
            If m_LoggedInUserClinicIDs Is Nothing Then
                m_LoggedInUserClinicIDs = AppUser.GetClinicIDsByAppUserAppPermissionCode(
                                                AppUser.LoggedInUser.ID, AppPermission.ManageAllClinicians)
            End If
            Return m_LoggedInUserClinicIDs
        End Get
    End Property


    Public Sub New(ByVal AppointmentObj As Tormevo.Model.Appointment)
        MyBase.New(AppointmentObj)
        ' Starts as kept; the cancel field defaults to False, so the pair is consistent without
        ' going through the setters.
        m_IsKeepDuplicateAppointmentSelected = True
    End Sub

    Public Sub New(ByVal AppointmentObj As Appointment)
        ' Only the underlying model is carried over, so the selection flags of the source wrapper
        ' are dropped and the copy starts as kept.
        MyBase.New(AppointmentObj.AppointmentModel)
        m_IsKeepDuplicateAppointmentSelected = True
    End Sub


#End Region

End Class
