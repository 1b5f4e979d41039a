' Wraps a Model.Appointment for binding, reading and writing most fields straight through to the
' wrapped model. The lookup wrappers for type, made type, status, reschedule reason, language and
' staff are held next to the model and copied into it when set. One constructor builds the model
' from a calendar event, using an optional family to resolve the attendee. The other adopts an
' existing model, and both precompute the date, time, status, WIC category and special-needs text.
' ReSchedule later moves the appointment to another event through the public setters, so
' notifications fire and the model stays in step.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class Appointment
    Inherits ViewModelBase

    ''' <summary>
    ''' The field initializer ensures a model exists for the calendar-event path to fill; the
    ''' model-taking constructor replaces it with the caller's object.
    ''' </summary>
    Private m_AppointmentModel As New Model.Appointment
    Private m_LanguageSpoken As Lookup.LanguageSpoken
    Private m_WicCategory As String
    Private m_AppointmentType As AppointmentType
    Private m_AppointmentMadeTypeVM As AppointmentMadeType
    Private m_AppointmentRescheduleReasonVM As Lookup.AppointmentRescheduleReason
    Private m_AppointmentStatus As AppointmentStatus
    Private m_ScheduledDateString As String
    Private m_ScheduledStartTimeString As String
    Private m_ScheduledEndTimeString As String
    Private m_Status As String
    Private m_SpecialNeeds As String
    Private m_WicStaffName As String
    ''' <summary>
    ''' Kept by the calendar-event constructor for ReSchedule; it stays Nothing when built from a
    ''' model, so ReSchedule never switches the status of those.
    ''' </summary>
    Private m_OriginalCalendarEvent As ICalendarEvent = Nothing
    ''' <summary>
    ''' Set True by the model constructor and by the calendar-event constructor when the event is a
    ''' CalendarAppointment; a plain event leaves it False.
    ''' </summary>
    Private m_IsBooked As Boolean
    Private m_WICStaff As AppointmentModule.WICStaff
    Private m_GenericStaffRole As AppointmentModule.GenericStaffRole
    Public Event AppointmentBooked(IsAppointmentBooked As Boolean)
    Private m_IsSelected As Boolean
    Private m_ThreadedCommentsVM As ThreadedComments

    'Added for QMATIC

    Public Sub New(CalendarEvent As ICalendarEvent,
                   Optional Family As Model.Family = Nothing)

        Initialize(CalendarEvent, Family)

    End Sub

    Public Sub New(AppointmentObj As Model.Appointment)

        Initialize(AppointmentObj)

    End Sub

    Public Property WICStaff As AppointmentModule.WICStaff
        Get
            Return m_WICStaff
        End Get
        Set(value As AppointmentModule.WICStaff)
            m_WICStaff = value
            ' A Nothing value also clears the model's staff, which ReSchedule relies on when
            ' switching between a staff member and a generic role.
            If value IsNot Nothing Then
                m_AppointmentModel.WICStaff = value.WICStaffModel
            Else
                m_AppointmentModel.WICStaff = Nothing
            End If
        End Set
    End Property


    Public Property GenericStaffRole As AppointmentModule.GenericStaffRole
        Get
            Return m_GenericStaffRole
        End Get
        Set(value As AppointmentModule.GenericStaffRole)
            m_GenericStaffRole = value
            ' As with WICStaff, Nothing clears the model's role; no change notification is raised
            ' by either setter.
            If value IsNot Nothing Then
                m_AppointmentModel.GenericStaffRole = value.GenericStaffRoleModel
            Else
                m_AppointmentModel.GenericStaffRole = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property AppointmentModel As Model.Appointment
        Get
            Return m_AppointmentModel
        End Get
    End Property

    Public Property ID() As Integer
        Get
            Return AppointmentModel.ID
        End Get
        Set(value As Integer)
            m_AppointmentModel.ID = value
        End Set
    End Property

    Public Property ScheduledDate() As Date
        Get
            Return m_AppointmentModel.ScheduledDate
        End Get
        Set(value As Date)
            m_AppointmentModel.ScheduledDate = value
            ' Both names are raised so a view bound to the text form refreshes along with the
            ' date.
            m_ScheduledDateString = value.ToShortDateString()
            RaisePropertyChanged("ScheduledDate", "ScheduledDateString")
        End Set
    End Property

    Public Property ScheduledStartTime() As TimeSpan
        Get
            Return m_AppointmentModel.ScheduledStartTime
        End Get
        Set(value As TimeSpan)
            m_AppointmentModel.ScheduledStartTime = value
            ' A zero TimeSpan keeps the previous display text while still notifying; for example,
            ' setting 00:00 after 09:30 leaves the 09:30 text showing.
            If value.Ticks > 0 Then
                m_ScheduledStartTimeString = value.StringValue()
            End If
            RaisePropertyChanged("ScheduledStartTime", "ScheduledStartTimeString")
        End Set
    End Property

    Public Property ScheduledEndTime() As TimeSpan
        Get
            Return m_AppointmentModel.ScheduledEndTime
        End Get
        Set(value As TimeSpan)
            m_AppointmentModel.ScheduledEndTime = value
            ' Same rule as the start time: a zero end time updates the model but not the text.
            If value.Ticks > 0 Then
                m_ScheduledEndTimeString = value.StringValue()
            End If
            RaisePropertyChanged("ScheduledEndTime", "ScheduledEndTimeString")
        End Set
    End Property

    Public Property AppointmentType As AppointmentType
        Get
            Return m_AppointmentType
        End Get
        Set(value As AppointmentType)
            m_AppointmentType = value
            ' Assigning Nothing clears only the wrapper; the model keeps its previous type.
            If value IsNot Nothing Then
                m_AppointmentModel.AppointmentType = value.AppointmentTypeModel
            End If
            RaisePropertyChanged("AppointmentType")
        End Set
    End Property

    Public Property AppointmentMadeTypeVM() As AppointmentMadeType
        Get
            ' Built lazily from the model when its made-type ID is non-zero, then cached; a zero
            ' ID yields Nothing until a value is assigned.
            If (m_AppointmentMadeTypeVM Is Nothing AndAlso m_AppointmentModel.AppointmentMadeTypeID <> 0) Then
                m_AppointmentMadeTypeVM = New AppointmentMadeType(m_AppointmentModel.AppointmentMadeType)
            End If
            Return m_AppointmentMadeTypeVM
        End Get
        Set(value As AppointmentMadeType)
            m_AppointmentMadeTypeVM = value
            If m_AppointmentMadeTypeVM IsNot Nothing Then
                m_AppointmentModel.AppointmentMadeType = m_AppointmentMadeTypeVM.AppointmentMadeTypeModel
            End If
            ' Marks the page dirty even for Nothing, and unlike most setters here raises no
            ' PropertyChanged.
            PageIsDirty = True

        End Set
    End Property


    Public Property AppointmentRescheduleReason As Lookup.AppointmentRescheduleReason
        Get
            ' Cached after the first read; the setter replaces the cache and, for a non-Nothing
            ' value, the model's reason.
            If (m_AppointmentRescheduleReasonVM Is Nothing AndAlso m_AppointmentModel.AppointmentRescheduleReasonID) Then
                m_AppointmentRescheduleReasonVM = New Lookup.AppointmentRescheduleReason(m_AppointmentModel.AppointmentRescheduleReason)
            End If

            Return m_AppointmentRescheduleReasonVM
        End Get
        Set(value As Lookup.AppointmentRescheduleReason)
            m_AppointmentRescheduleReasonVM = value
            If m_AppointmentRescheduleReasonVM IsNot Nothing Then
                m_AppointmentModel.AppointmentRescheduleReason = m_AppointmentRescheduleReasonVM.AppointmentRescheduleReasonModel
            End If
        End Set
    End Property

    Public Property IsRescheduledByOrRequestedByParticipant As Boolean
        Get
            Return m_AppointmentModel.IsRescheduledByOrRequestedByParticipant

        End Get
        Set(value As Boolean)
            m_AppointmentModel.IsRescheduledByOrRequestedByParticipant = value
        End Set
    End Property

    Public Property AppointmentStatus As AppointmentStatus
        Get
            ' Same lazy pattern as made type: the wrapper is built from the model only for a
            ' non-zero status ID.
            If (m_AppointmentStatus Is Nothing AndAlso m_AppointmentModel.AppointmentStatusID <> 0) Then
                m_AppointmentStatus = New AppointmentStatus(m_AppointmentModel.AppointmentStatus)
            End If
            Return m_AppointmentStatus
        End Get
        Set(value As AppointmentStatus)
            m_AppointmentStatus = value
            If m_AppointmentStatus IsNot Nothing Then
                m_AppointmentModel.AppointmentStatus = m_AppointmentStatus.AppointmentStatusModel
            End If
            ' Status text is derived here so the read-only Status property needs no lookup;
            ' Nothing gives an empty string.
            m_Status = If(m_AppointmentStatus Is Nothing, String.Empty, m_AppointmentStatus.Name)
            RaisePropertyChanged("AppointmentStatus", "Status")
        End Set
    End Property


    Public ReadOnly Property Status As String
        Get
            Return m_Status
        End Get
    End Property


    Public ReadOnly Property ScheduledDateString() As String
        Get
            Return m_ScheduledDateString
        End Get
    End Property

    Public ReadOnly Property ScheduledStartTimeString() As String
        Get
            Return m_ScheduledStartTimeString
        End Get
    End Property

    Public ReadOnly Property ScheduledEndTimeString() As String
        Get
            Return m_ScheduledEndTimeString
        End Get
    End Property

    Public ReadOnly Property WicStaffName() As String
        Get
            Return m_WicStaffName
        End Get
    End Property

    Public Property Individual() As Model.Individual
        Get
            Return m_AppointmentModel.Individual
        End Get
        Set(value As Model.Individual)
            ' Nothing leaves the model's individual unchanged but still marks the page dirty and
            ' raises the three dependent names.
            If value IsNot Nothing Then
                ClearValidationErrors("Individual")
                m_AppointmentModel.Individual = value
                RaisePropertyChanged("Individual")
                ' Family and high-risk flag follow the newly chosen person so the appointment
                ' matches them.
                Me.m_AppointmentModel.FamilyID = value.FamilyID
                Me.m_AppointmentModel.IsHighRisk = value.IsHighRisk

                Me.m_WicCategory = value.GetWICCategoryName()
                ' A special-need name is shown only for a positive ID; a missing or zero ID gives
                ' an empty string.
                If Me.Individual.lkSpecialNeedID.HasValue AndAlso Me.Individual.lkSpecialNeedID.Value > 0 Then
                    Me.m_SpecialNeeds = Me.Individual.SpecialNeed.Name
                Else
                    Me.m_SpecialNeeds = String.Empty
                End If

            End If
            PageIsDirty = True
            RaisePropertyChanged("IsHighRisk", "WicCategory", "SpecialNeeds")
        End Set
    End Property

    Public ReadOnly Property WicCategory As String
        Get
            Return m_WicCategory
        End Get

    End Property

    Public Property LanguageSpoken As Lookup.LanguageSpoken
        Get
            Return m_LanguageSpoken
        End Get
        Set(value As Lookup.LanguageSpoken)
            m_LanguageSpoken = value
            ' Only the ID reaches the model, and Nothing keeps the model's previous language ID.
            If value IsNot Nothing Then
                m_AppointmentModel.LanguageSpokenID = value.ID
            End If
            RaisePropertyChanged("LanguageSpoken")
        End Set
    End Property

    Public Property IsHighRisk As Boolean
        Get
            Return m_AppointmentModel.IsHighRisk
        End Get
        Set(value As Boolean)
            m_AppointmentModel.IsHighRisk = value
            RaisePropertyChanged("IsHighRisk")
        End Set
    End Property

    Public ReadOnly Property SpecialNeeds As String
        Get
            Return m_SpecialNeeds
        End Get
    End Property

    Public ReadOnly Property ParentGardianName As String
        Get
            ' Requires the model's Individual and its Family to be set; only the first parent or
            ' guardian is shown, and the result is empty when that one is absent.
            Return If(m_AppointmentModel.Individual.Family.ParentGuardian1 IsNot Nothing, m_AppointmentModel.Individual.Family.ParentGuardian1.FullName, String.Empty)
        End Get
    End Property

    Public ReadOnly Property ParticipantName As String
        Get
            ' Requires the model's Individual to be set.
            Return m_AppointmentModel.Individual.FullName
        End Get
    End Property

    Public Event SelectionChanged()

    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsSelected = value
            ' The property notification is raised before SelectionChanged, so handlers of that
            ' event read the new value.
            RaisePropertyChanged("IsSelected")
            RaiseEvent SelectionChanged()
        End Set

    End Property
    Public ReadOnly Property CreatedOn As DateTime
        Get
            Return m_AppointmentModel.CreatedDate
        End Get
    End Property

    Public ReadOnly Property CreatedBy As String
        Get
            ' Gives Nothing rather than an empty string when no creating user is attached.
            Return If(m_AppointmentModel.CreatedByAppUser IsNot Nothing, m_AppointmentModel.CreatedByAppUser.UserName, Nothing)
        End Get
    End Property

    Public ReadOnly Property ModifiedOn As DateTime
        Get
            Return m_AppointmentModel.LastModifiedDate
        End Get
    End Property

    Public ReadOnly Property ModifiedBy As String
        Get
            ' Same rule as CreatedBy, for the last modifying user.
            Return If(m_AppointmentModel.LastModifiedByAppUser IsNot Nothing, m_AppointmentModel.LastModifiedByAppUser.UserName, Nothing)
        End Get
    End Property


    Public ReadOnly Property AppointmentRescheduleReasons As IList(Of Lookup.AppointmentRescheduleReason)
        Get
            ' The same configured list is returned for every appointment.
            Return ConfigurationVM.AppointmentRescheduleReasons
        End Get
    End Property


    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Created once, on first read, so the three handlers are attached only once.
            If m_ThreadedCommentsVM Is Nothing Then
                ' With an existing thread ID, the wrapper gets a thread carrying only that ID, and
                ' its dirty flag is cleared so that loading it does not count as an edit.
                If m_AppointmentModel.CommentThreadID IsNot Nothing Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_AppointmentModel.CommentThreadID.Value})
                    m_ThreadedCommentsVM.PageIsDirty = False
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Any comment add, edit or delete marks the appointment dirty; the comment item itself is not
    ''' used.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If (m_ThreadedCommentsVM IsNot Nothing) Then
            PageIsDirty = True
        End If
    End Sub

    Private Sub Initialize(CalendarEvent As ICalendarEvent,
                           Optional Family As Model.Family = Nothing)

        m_OriginalCalendarEvent = CalendarEvent

        If m_AppointmentModel Is Nothing Then
            m_AppointmentModel = New Model.Appointment()
        End If

        With m_AppointmentModel
            If CalendarEvent.Group IsNot Nothing Then
                ' A group ID above 0 becomes the clinic; a group ID of 0, or no group, falls back
                ' to the current clinic. For example, Group.ID = 0 gives Clinic.Current.ID.
                .ClinicID = If(CalendarEvent.Group.ID > 0, CalendarEvent.Group.ID, Model.Clinic.Current.ID)
            Else
                .ClinicID = Model.Clinic.Current.ID
            End If
            .ScheduledDate = CalendarEvent.StartTime.Date
            .ScheduledStartTime = CalendarEvent.StartTime.TimeOfDay
            .ScheduledEndTime = CalendarEvent.EndTime.TimeOfDay
            ' Display text is set directly instead of through the setters, so no notifications
            ' fire during construction, and zero times still get text.
            m_ScheduledDateString = .ScheduledDate.ToShortDateString()
            m_ScheduledStartTimeString = .ScheduledStartTime.StringValue()
            m_ScheduledEndTimeString = .ScheduledEndTime.StringValue()
            ' Only a CalendarAppointment carries booking data (status, ID, slot, made type, assets
            ' and comment thread); a plain event leaves these at the model defaults.
            If TypeOf CalendarEvent Is CalendarAppointment Then
                Dim CalendarAppoinment As CalendarAppointment = CType(CalendarEvent, CalendarAppointment)
                .AppointmentStatusID = CalendarAppoinment.Status.ID
                .ID = CalendarAppoinment.ID
                .MasterCalendarSlotID = CalendarAppoinment.SlotID
                .AppointmentMadeTypeID = CalendarAppoinment.CalendarEventMadeType.ID
                ' Asset and Location resources both become AppointmentAsset rows pointing back at
                ' this model; if none match, Assets is left untouched. Staff resources are handled
                ' further down.
                If CalendarAppoinment.Resources IsNot Nothing AndAlso CalendarAppoinment.Resources.Count > 0 AndAlso CalendarAppoinment.Resources.Any(Function(_R) _R.ResourceType = CalendarResourceType.Asset OrElse _R.ResourceType = CalendarResourceType.Location) Then
                    Dim assestList As List(Of AppointmentAsset) = New List(Of AppointmentAsset)
                    For Each Asset In CalendarAppoinment.Resources.Where(Function(_As) _As.ResourceType = CalendarResourceType.Asset OrElse _As.ResourceType = CalendarResourceType.Location)
                        Dim AppAsset As AppointmentAsset = New AppointmentAsset With {.Appointment = Me.m_AppointmentModel, .AssetID = Asset.ID}
                        AppAsset.MasterCalendarDayAssetID = Asset.CalendarDayAssetID
                        assestList.Add(AppAsset)

                    Next
                    .Assets = assestList
                End If
                .CommentThreadID = CalendarAppoinment.CommentThreadID
                m_IsBooked = True
            End If

            ' Only the first attendee is used.
            If CalendarEvent.Attendees.Count > 0 Then
                Dim IndividualID As Integer = CalendarEvent.Attendees(0).ID
                Dim t_Individual As Model.Individual = Nothing
                ' With a family, Single throws unless exactly one of its individuals has the ID.
                ' Without one, only IndividualID is set, and the lines below need the model's
                ' Individual to be available from it.
                If Family IsNot Nothing Then
                    m_AppointmentModel.Individual = Family.AllIndividuals.Single(Function(_I) _I.ID = IndividualID)
                Else
                    m_AppointmentModel.IndividualID = IndividualID
                End If

                t_Individual = m_AppointmentModel.Individual
                .FamilyID = t_Individual.FamilyID
                ' The language comes from the individual's family, and Single throws unless the
                ' configured list holds that ID exactly once.
                .LanguageSpokenID = t_Individual.Family.lkLanguageSpokenID
                m_LanguageSpoken = ConfigurationVM.LanguagesSpoken.Where(Function(_LS) _LS.ID = .LanguageSpokenID).Single()
                .IsHighRisk = t_Individual.IsHighRisk
                m_WicCategory = t_Individual.GetWICCategoryName()
                If t_Individual.lkSpecialNeedID Is Nothing OrElse t_Individual.lkSpecialNeedID.Value <= 0 Then
                    m_SpecialNeeds = String.Empty
                Else
                    m_SpecialNeeds = Individual.SpecialNeed.Name
                End If
            ElseIf Family IsNot Nothing Then
                ' With no attendee but a family, only the family and language are set, so
                ' WicCategory and SpecialNeeds stay Nothing.
                .FamilyID = Family.ID
                .LanguageSpokenID = Family.lkLanguageSpokenID
                m_LanguageSpoken = ConfigurationVM.LanguagesSpoken.Where(Function(_LS) _LS.ID = .LanguageSpokenID).Single()
            Else
                ' With neither an attendee nor a family, the clinic configuration's language is
                ' used and FamilyID is left as is.
                m_LanguageSpoken = ConfigurationVM.LanguagesSpoken.Where(Function(_LS) _LS.ID = Model.ClinicConfiguration.Current.lkLanguageSpokenID).Single()
            End If


            ' The first Staff resource decides. A staff record is used only when the lookup by ID
            ' returns one whose name equals the resource name; for example, ID 12 with a different
            ' name falls through to generic role 12. The fields are set directly, so no
            ' notifications fire.
            If CalendarEvent.Resources IsNot Nothing AndAlso CalendarEvent.Resources.Count > 0 AndAlso CalendarEvent.Resources.Any(Function(_R) _R.ResourceType = CalendarResourceType.Staff) Then
                Dim spr = CalendarEvent.Resources.FirstOrDefault(Function(_R) _R.ResourceType = CalendarResourceType.Staff)
                If spr IsNot Nothing Then
                    Dim ID = spr.ID
                    Dim staff = Model.AppointmentModule.GetWICStaff(ID)

                    If staff IsNot Nothing AndAlso staff.Name = spr.Name Then
                        m_WICStaff = New AppointmentModule.WICStaff(staff)
                        m_WicStaffName = staff.Name
                        .WICStaff = staff
                    Else
                        Dim staffRole = Model.AppointmentModule.GetGenericStaffRoleByID(ID)
                        m_GenericStaffRole = New AppointmentModule.GenericStaffRole(staffRole)
                        m_WicStaffName = m_GenericStaffRole.Name
                        Me.m_AppointmentModel.GenericStaffRole = staffRole
                    End If
                End If
            End If


            ' The type ID comes from the event subtype, and the wrapper is built from the model's
            ' AppointmentType for that ID.
            .AppointmentTypeID = CalendarEvent.EventSubType.ID
            m_AppointmentType = New AppointmentType(.AppointmentType)

            ' Reading the AppointmentStatus property runs its lazy build from AppointmentStatusID,
            ' which fills m_AppointmentStatus for the same expression; the bare field would still
            ' be Nothing here.
            m_Status = If(Me.AppointmentStatus Is Nothing, String.Empty, m_AppointmentStatus.Name)

        End With
    End Sub


    Private Sub Initialize(AppointmentObj As Model.Appointment)
        ' The given model is adopted as is, so edits through this view-model go to that object.
        m_AppointmentModel = AppointmentObj
        m_IsBooked = True
        With Me
            With .m_AppointmentModel
                ' Requires the model's Individual to be set.
                Dim t_Individual As Model.Individual = .Individual
                m_WicCategory = t_Individual.GetWICCategoryName()
                If t_Individual.lkSpecialNeedID Is Nothing OrElse t_Individual.lkSpecialNeedID.Value <= 0 Then
                    m_SpecialNeeds = String.Empty
                Else
                    m_SpecialNeeds = Individual.SpecialNeed.Name
                End If

                ' Unlike the calendar-event path, the language comes from the stored appointment's
                ' own ID, not from the family.
                m_LanguageSpoken = ConfigurationVM.LanguagesSpoken.Where(Function(_LS) _LS.ID = .LanguageSpokenID).Single()

            End With
            .m_AppointmentType = New AppointmentType(.m_AppointmentModel.AppointmentType)
            ' The same lazy read of AppointmentStatus as in the other constructor fills the field
            ' before its Name is used.
            .m_Status = If(.AppointmentStatus Is Nothing, String.Empty, m_AppointmentStatus.Name)
            ' These are computed unconditionally, so zero times get text here too.
            .m_ScheduledDateString = .m_AppointmentModel.ScheduledDate.ToShortDateString()
            .m_ScheduledStartTimeString = .m_AppointmentModel.ScheduledStartTime.StringValue()
            .m_ScheduledEndTimeString = .m_AppointmentModel.ScheduledEndTime.StringValue()

        End With
    End Sub

    Public Sub UpdateLanguageSpoken(LanguageSpokenID As Integer)
        ' Goes through the setter so the model ID updates and the change is notified; Single
        ' throws for an ID that is not configured.
        LanguageSpoken = ConfigurationVM.LanguagesSpoken.Where(Function(_LS) _LS.ID = LanguageSpokenID).Single()
    End Sub

    ''' <summary>
    ''' Staff is resolved the same way as in Initialize: a WIC staff record when both ID and name
    ''' match, otherwise a generic role with that ID. The wrappers, the model's staff or role and
    ''' the shown name are replaced here.
    ''' </summary>
    Public Function ReSchedule(CalendarEvent As CalendarEvent) As Boolean

        ' If the event has no Staff resource, the current staff or role assignment is kept.
        If CalendarEvent.Resources IsNot Nothing AndAlso CalendarEvent.Resources.Count > 0 AndAlso CalendarEvent.Resources.Any(Function(_R) _R.ResourceType = CalendarResourceType.Staff) Then
            Dim spr = CalendarEvent.Resources.FirstOrDefault(Function(_R) _R.ResourceType = CalendarResourceType.Staff)
            If spr IsNot Nothing Then
                Dim ID = spr.ID
                Dim staff = Model.AppointmentModule.GetWICStaff(ID)

                If staff IsNot Nothing AndAlso staff.Name = spr.Name Then
                    WICStaff = New AppointmentModule.WICStaff(staff)
                    GenericStaffRole = Nothing
                    ' The name field is written directly, so no notification is raised for
                    ' WicStaffName.
                    m_WicStaffName = staff.Name
                Else
                    Dim staffRole = Model.AppointmentModule.GetGenericStaffRoleByID(ID)
                    GenericStaffRole = New AppointmentModule.GenericStaffRole(staffRole)
                    WICStaff = Nothing
                    m_WicStaffName = m_GenericStaffRole.Name
                End If
            End If
        End If

        ' Assigned through the setters so the display text and notifications update; a zero start
        ' or end time keeps the old text, as in those setters.
        ScheduledDate = CalendarEvent.StartTime.Date
        ScheduledStartTime = CalendarEvent.StartTime.TimeOfDay
        ScheduledEndTime = CalendarEvent.EndTime.TimeOfDay

        ' Only an appointment whose source event had an ID above 0 gets its status switched to
        ' the configured Rescheduled status. A fresh slot keeps its status. Assigning through the
        ' property also refreshes Status.
        If m_OriginalCalendarEvent IsNot Nothing AndAlso m_OriginalCalendarEvent.ID > 0 Then
            ' Single throws unless the configured statuses contain exactly one with the
            ' Rescheduled ID.
            Me.AppointmentStatus = ConfigurationVM.AppointmentStatuses.Where(Function(AppStatus) AppStatus.ID = Tormevo.Clinic.ViewModel.AppointmentStatus.Rescheduled).Single()
        End If

    End Function

End Class
