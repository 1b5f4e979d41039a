''' <summary>
''' Books the appointments a family needs in one step from the availability search. Results and
''' the popups it needs (duplicates, pending list, assets) are reported through events.
''' The appointments to book are those chosen on the calendar, or those proposed from what the
''' search criteria find (the first free time of a slot offering each appointment type); booking
''' saves them all or none (AddOrUpdateAppointments) and raises BookAppointmentsCompleted, or
''' BookAppointmentsFailed with "concurrency" when a time was taken meanwhile, "unexpected" on an error.
''' </summary>
Partial Public Class QuickAppointmentScheduling
    Inherits ViewModelBase

    Public Event BookAppointmentsCompleted(ByVal BookedAppointments As List(Of Model.Appointment))
    Public Event BookAppointmentsFailed(ByVal FailureReason As String)
    Public Event AbortSchedulingAppointment()
    Public Event ShowOrHideValidationError()
    Public Event ShowOrHideManageDuplicateAppointments(ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideManagePendingListAppointmentsConfirmation(ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideAddAssetsToAppointment(ByVal ShowOrHideOption As Boolean)

    ''' <summary>Appointment status of an appointment moved to another time (as mass rescheduling sets it).</summary>
    Private Const RescheduledStatusID As Integer = 2

    Private m_ProposedAppointments As New ObservableCollection(Of Model.Appointment)

    ''' <summary>The appointments the confirmation books, each with its day, time and staff.</summary>
    Public Property ProposedAppointments As ObservableCollection(Of Model.Appointment)
        Get
            Return m_ProposedAppointments
        End Get
        Set(value As ObservableCollection(Of Model.Appointment))
            m_ProposedAppointments = value
            RaisePropertyChanged("ProposedAppointments", "HasProposedAppointments")
        End Set
    End Property

    Public ReadOnly Property HasProposedAppointments As Boolean
        Get
            Return m_ProposedAppointments IsNot Nothing AndAlso m_ProposedAppointments.Count > 0
        End Get
    End Property

    ''' <summary>Books the proposed appointments.</summary>
    Public ReadOnly Property BookAppointmentsCommand As ICommand
        Get
            Return New RelayCommand(Sub(param) BookAppointments(), Function(param) HasProposedAppointments AndAlso Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>Gives the scheduling up.</summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(param)
                                        ShowPopup = False
                                        RaiseEvent AbortSchedulingAppointment()
                                    End Sub)
        End Get
    End Property

    ''' <summary>
    ''' The appointments to book: those chosen on the calendar as they are; else, for each appointment type
    ''' the criteria ask for (as many as asked, for the member chosen) or each appointment to move, the first
    ''' free time, from the earliest day on, of a slot found that offers the type, lasting the time expected.
    ''' </summary>
    Private Sub ProposeAppointments()
        If Criteria Is Nothing Then
            ProposedAppointments = New ObservableCollection(Of Model.Appointment)(If(Appointments, New List(Of Model.Appointment)))
            Return
        End If
        ' Until a time is found, each appointment wanted holds its length in ScheduledEndTime.
        Dim wanted As New List(Of Model.Appointment)
        If Appointments IsNot Nothing AndAlso Appointments.Count > 0 Then
            wanted.AddRange(Appointments.Select(Function(_A) New Model.Appointment With {.ID = _A.ID, .FamilyID = _A.FamilyID, .IndividualID = _A.IndividualID, .AppointmentTypeID = _A.AppointmentTypeID,
                                                                                         .IsHighRisk = _A.IsHighRisk, .CommentThreadID = _A.CommentThreadID, .AppointmentStatusID = RescheduledStatusID,
                                                                                         .ScheduledEndTime = _A.ScheduledEndTime - _A.ScheduledStartTime}))
        ElseIf Criteria.AppointmentTypes IsNot Nothing Then
            For Each _Filter As AppointmentTypeSearchFilter In Criteria.AppointmentTypes.Where(Function(_F) _F.SelectedAppointmentType IsNot Nothing)
                For _Index As Integer = 1 To Math.Max(_Filter.NumberOfAppointments.GetValueOrDefault(1), 1)
                    wanted.Add(New Model.Appointment With {.FamilyID = If(Family Is Nothing, 0, Family.ID), .AppointmentTypeID = _Filter.SelectedAppointmentType.ID, .IsHighRisk = _Filter.IsHighRisk,
                                                           .IndividualID = If(_Filter.SelectedIndividual Is Nothing, 0, _Filter.SelectedIndividual.ID),
                                                           .ScheduledEndTime = TimeSpan.FromMinutes(If(_Filter.SelectedAppointmentTime Is Nothing, 0, _Filter.SelectedAppointmentTime.TimeValue))})
                Next
            Next
        End If

        Dim days As List(Of Model.MasterCalendarDay) = Model.AppointmentModule.SearchAppointmentsForAvailability(ClinicMasterCalendarSearchEngine.ConvertToModelAppointmentAvailabilitySearchCriteria(Criteria))
        Dim taken As New List(Of Model.Appointment)(days.SelectMany(Function(_D) If(_D.Appointments, New List(Of Model.Appointment))).Where(Function(_A) Not _A.IsCancelled))
        Dim proposed As New List(Of Model.Appointment)
        For Each appointment As Model.Appointment In wanted
            Dim request As Model.Appointment = appointment
            Dim duration As TimeSpan = request.ScheduledEndTime
            For Each _Day As Model.MasterCalendarDay In days.OrderBy(Function(_D) _D.ScheduledDate)
                Dim slot = If(_Day.MasterCalendarSlots, New List(Of Model.MasterCalendarSlot)).OrderBy(Function(_S) _S.StartTime).FirstOrDefault(
                    Function(_S) (_S.AppointmentTypes Is Nothing OrElse _S.AppointmentTypes.Count = 0 OrElse _S.AppointmentTypes.Any(Function(_T) _T.AppointmentTypeID = request.AppointmentTypeID)) AndAlso
                                 Not taken.Any(Function(_A) _A.ScheduledDate.Date = _Day.ScheduledDate.Date AndAlso Nullable.Equals(_A.WICStaffID, _S.WICStaffID) AndAlso
                                                            _A.ScheduledStartTime < _S.StartTime + If(duration > TimeSpan.Zero, duration, _S.EndTime - _S.StartTime) AndAlso _S.StartTime < _A.ScheduledEndTime))
                If slot Is Nothing Then Continue For
                request.ClinicID = _Day.ClinicID
                request.ScheduledDate = _Day.ScheduledDate.Date
                request.StartDate = _Day.ScheduledDate.Date
                request.EndDate = _Day.ScheduledDate.Date
                request.ScheduledStartTime = slot.StartTime
                request.ScheduledEndTime = slot.StartTime + If(duration > TimeSpan.Zero, duration, slot.EndTime - slot.StartTime)
                request.WICStaffID = slot.WICStaffID
                request.GenericStaffRoleID = slot.GenericStaffRoleID
                request.MasterCalendarSlotID = slot.ID
                request.LanguageSpokenID = Criteria.LanguageSpokenID
                taken.Add(request)
                proposed.Add(request)
                Exit For
            Next
        Next
        ProposedAppointments = New ObservableCollection(Of Model.Appointment)(proposed)
        If proposed.Count < wanted.Count Then
            AddValidationError("ProposedAppointments", StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.QuickAppointmentScheduling.InformationMessages.NoAvailabilityFound, MessageType.Informational)
            RaiseEvent ShowOrHideValidationError()
        End If
    End Sub

    ''' <summary>
    ''' Books the proposed appointments for the family, all or none. A time taken by another booking
    ''' meanwhile fails the booking ("concurrency"), as does any error ("unexpected").
    ''' </summary>
    Public Sub BookAppointments()
        If Not HasProposedAppointments Then Return
        Dim toBook As List(Of Model.Appointment) = m_ProposedAppointments.ToList()
        For Each appointment As Model.Appointment In toBook.Where(Function(_A) _A.FamilyID = 0 AndAlso Family IsNot Nothing)
            appointment.FamilyID = Family.ID
        Next
        Dim conflicts As List(Of Integer)
        Try
            conflicts = Model.AppointmentModule.AddOrUpdateAppointments(toBook, True, True)
        Catch ex As Exception
            RaiseEvent BookAppointmentsFailed("unexpected")
            Return
        End Try
        If conflicts IsNot Nothing AndAlso conflicts.Contains(-1) Then
            RaiseEvent BookAppointmentsFailed("concurrency")
            Return
        End If
        Appointments = toBook
        ShowPopup = False
        RaiseEvent BookAppointmentsCompleted(toBook)
    End Sub
End Class
