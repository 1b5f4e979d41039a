' View models for a family's scheduling screens. FamilyAppointmentDetail wraps one member's
' appointment. AppointmentHistoryItem is a read-only row for a past appointment.
' NutritionEducationClassDetail wraps a nutrition class and builds one
' NutritionEducationClassAttendeeDetail row for each attendee from the family. Most display
' strings are computed once in the constructors; the rest are read live from the model on each
' get. Buttons are RelayCommands that only raise events carrying the appointment or class, so the
' owning screen does the actual reschedule, cancel or telehealth work. Comment threads are created
' lazily on first read, and in FamilyAppointmentDetail hiding the comments may save the thread and
' link its ID back to the appointment.
Imports System.Linq
Imports System.Windows
Imports Tormevo.Model
Imports Tormevo.Framework.ExtensionMethods


''' <summary>
''' A family member's appointment as shown in the family's appointment list. Header values are
''' turned into display strings in the constructor. Schedule values are read from the appointment
''' each time they are requested.
''' </summary>
Public Class FamilyAppointmentDetail
    Inherits ApplicantListMemberVM

#Region "Member Variables"
    Private m_Family As Family
    Private m_Appointment As Model.Appointment
    Private m_Individual As Individual
    Private m_ParticipantAge As String
    Private m_IndividualDetails As IndividualHeaderDetails
    Private m_Status As String
    ''' <summary>
    ''' Stays Nothing unless the member's header entry says the member is certified.
    ''' </summary>
    Private m_CertificaitonPeriod As String
    Private m_IsWoman As Boolean
    Private m_IsFemaleChild As Boolean
    Private m_IsMaleChild As Boolean
    Private m_IsFemaleInfant As Boolean
    Private m_IsMaleInfant As Boolean
    Private m_WICCategoryDisplayText As String
    Private m_NextFoodIssuanceDate As String
    Private m_ThreadedCommentsVM As ThreadedComments
    Private m_OriginalThreadedCommentsVM As ThreadedComments
    Private m_IsCommentsUpdated As Boolean
    Private m_WICStaffName As String
    Private m_ClinicName As String
    Private m_SpecialNeedsInfo As String
    Private m_Assets As List(Of DisplayStringValue)
#End Region

#Region "Events"
    ''' <summary>
    ''' Event raised when Reschedule button is clicked
    ''' </summary>
    ''' <param name="Appointment">The appointment that Reschedule was clicked on</param>
    Public Event ReScheduleAppointmentClicked(ByVal Appointment As Model.Appointment)

    ''' <summary>
    ''' Event raised when Cancel button is clicked
    ''' </summary>
    ''' <param name="Appointment">The appointment that Cancel was clicked on</param>
    Public Event CancelAppointmentClicked(ByVal Appointment As Model.Appointment)

    Public Event TelehealthGoogleMeetAppointmentClicked(ByVal Appointment As Model.Appointment)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' One appointment of a family member. The member's status, certification period and next
    ''' food issuance come from the member's entry in HeaderDetails, when there is one.
    ''' </summary>
    Public Sub New(ByVal Appointment As Model.Appointment, ByVal Individual As Individual, ByVal Family As Family, ByVal HeaderDetails As List(Of IndividualHeaderDetails))
        ' Name reads FullName from the base class's IndividualModel, not from m_Individual.
        MyBase.New(Individual)
        m_Appointment = Appointment
        m_Individual = Individual
        m_Family = Family
        If HeaderDetails IsNot Nothing Then
            ' Header entries are matched on IndividualID. If several match, the first one wins. If
            ' none match, or HeaderDetails is Nothing, Status, CertificationPeriod and
            ' NextFoodIssuanceDate all stay Nothing.
            m_IndividualDetails = HeaderDetails.FirstOrDefault(Function(_H) _H.IndividualID = Individual.ID)
        End If
        If m_IndividualDetails IsNot Nothing Then
            ' ToString on Status gives the status member's name as the display text.
            m_Status = m_IndividualDetails.Status.ToString()
            If m_IndividualDetails.IsCertified Then
                ' The period is built as start short date, " - ", end short date.
                ' GetValueOrDefault means a missing start or end date is printed as
                ' DateTime.MinValue's short date instead of throwing.
                m_CertificaitonPeriod = m_IndividualDetails.CertificationStartDate.GetValueOrDefault().ToShortDateString() & " - " & m_IndividualDetails.CertificationEndDate.GetValueOrDefault().ToShortDateString()
            End If
            ' With no next issuance date the display string stays Nothing rather than an empty
            ' string.
            If m_IndividualDetails.NextFoodIssuanceDate.HasValue Then
                m_NextFoodIssuanceDate = m_IndividualDetails.NextFoodIssuanceDate.Value.ToShortDateString()
            End If
        End If
    End Sub
#End Region

#Region "Public Properties"
    Public ReadOnly Property Appointment As Model.Appointment
        Get
            Return m_Appointment
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return IndividualModel.FullName
        End Get
    End Property

    Public ReadOnly Property WICCategoryDisplayText() As String
        Get
            Return m_WICCategoryDisplayText
        End Get
    End Property

    Public ReadOnly Property FamilyID() As String
        Get
            Return m_Family.WicId
        End Get
    End Property

    Public ReadOnly Property ParticipantAge() As String
        Get
            Return m_ParticipantAge
        End Get
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return m_Status
        End Get
    End Property

    Public ReadOnly Property CertificationPeriod() As String
        Get
            Return m_CertificaitonPeriod
        End Get
    End Property

    Public ReadOnly Property NextFoodIssuanceDate() As String
        Get
            Return m_NextFoodIssuanceDate
        End Get
    End Property

    Public ReadOnly Property IsWoman() As Boolean
        Get
            Return m_IsWoman
        End Get
    End Property

    Public ReadOnly Property IsFemaleChild() As Boolean
        Get
            Return m_IsFemaleChild
        End Get
    End Property

    Public ReadOnly Property IsMaleChild() As Boolean
        Get
            Return m_IsMaleChild
        End Get
    End Property

    Public ReadOnly Property IsFemaleInfant() As Boolean
        Get
            Return m_IsFemaleInfant
        End Get
    End Property

    Public ReadOnly Property IsMaleInfant() As Boolean
        Get
            Return m_IsMaleInfant
        End Get
    End Property

    ''' <summary>
    ''' Computed on every read, so a change to the underlying appointment is reflected the next time
    ''' the binding reads it.
    ''' </summary>
    Public ReadOnly Property ScheduledDate() As String
        Get
            Return m_Appointment.ScheduledDate.ToShortDateString
        End Get
    End Property

    Public ReadOnly Property ScheduledTime() As String
        Get
            ' Joins the two time values' StringValue text with " to " between them.
            Return m_Appointment.ScheduledStartTime.StringValue & " to " & m_Appointment.ScheduledEndTime.StringValue
        End Get
    End Property

    Public ReadOnly Property AppointmentType() As String
        Get
            Return m_Appointment.AppointmentType.Name
        End Get
    End Property
    Public ReadOnly Property WICStaffName() As String
        Get
            Return m_WICStaffName
        End Get
    End Property

    Public ReadOnly Property ClinicName() As String
        Get
            Return m_ClinicName
        End Get
    End Property

    Public ReadOnly Property Assets() As List(Of DisplayStringValue)
        Get
            Return m_Assets
        End Get
    End Property

    Public ReadOnly Property SpecialNeedsInfo() As String
        Get
            Return m_SpecialNeedsInfo
        End Get
    End Property

    ''' <summary>
    ''' The ICommand that is called when the Reschedule button is clicked.
    ''' </summary>
    Public ReadOnly Property ReScheduleAppointmentCommand() As Input.ICommand
        Get
            ' A new RelayCommand is built on every read. Whether the button is enabled is decided
            ' by the appointment's own CanRescheduleAppointment check.
            Return New RelayCommand(AddressOf OnReschedule, AddressOf m_Appointment.CanRescheduleAppointment)
        End Get
    End Property

    ''' <summary>
    ''' The ICommand that is called when the Cancel button is clicked.
    ''' </summary>
    Public ReadOnly Property CancelAppointmentCommand() As Input.ICommand
        Get
            ' Enablement comes from the appointment's CanCancelAppointment, so the rules for
            ' cancelling live in the model rather than here.
            Return New RelayCommand(AddressOf OnCancel, AddressOf m_Appointment.CanCancelAppointment)
        End Get
    End Property

    ''' <summary>
    ''' Th ICommand that is called when the Start Telehealth Session button is clicked.
    ''' </summary>
    Public ReadOnly Property TelehealthGoogleMeetCommand() As Input.ICommand
        Get
            ' No can-execute delegate is passed here, unlike the reschedule and cancel commands.
            Return New RelayCommand(AddressOf OnTelehealthGoogleMeetAppointment)
        End Get
    End Property
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Called when the Reschedule Appointment button is clicked
    ''' </summary>
    Private Sub OnReschedule(ByVal param As Object)
        ' The command parameter is ignored; the event always carries the appointment this view
        ' model was built with.
        RaiseEvent ReScheduleAppointmentClicked(m_Appointment)
    End Sub

    ''' <summary>
    ''' Called when the Cancel Appointment button is clicked
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        RaiseEvent CancelAppointmentClicked(m_Appointment)
    End Sub

    Private Sub OnTelehealthGoogleMeetAppointment(ByVal param As Object)
        RaiseEvent TelehealthGoogleMeetAppointmentClicked(m_Appointment)
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The thread view model is created on first read and then reused. If the appointment already
    ''' has a thread ID, the thread is loaded by that ID and PageIsDirty is cleared so it starts out
    ''' clean. Otherwise an empty thread is made. The HideButtonClicked handler is attached only
    ''' inside this creation branch, so it is attached once.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If m_Appointment.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_Appointment.CommentThreadID.Value})
                    m_ThreadedCommentsVM.PageIsDirty = False
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If
                AddHandler m_ThreadedCommentsVM.HideButtonClicked, AddressOf UpdateComment
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Runs when the comments panel is hidden. It decides whether anything changed, and if so saves
    ''' the thread. With no original snapshot, any comment at all counts as a change. With a
    ''' snapshot, a different comment count or any edited comment counts. m_IsCommentsUpdated is
    ''' never set back to False here, so once it is set, each later hide saves again.
    ''' </summary>
    Private Sub UpdateComment()

        If m_OriginalThreadedCommentsVM Is Nothing AndAlso m_ThreadedCommentsVM.CommentItems.Count > 0 Then
            m_IsCommentsUpdated = True
        ElseIf m_OriginalThreadedCommentsVM IsNot Nothing AndAlso m_OriginalThreadedCommentsVM.CommentItems.Count <> m_ThreadedCommentsVM.CommentItems.Count Then
            m_IsCommentsUpdated = True
        ElseIf m_OriginalThreadedCommentsVM IsNot Nothing AndAlso m_OriginalThreadedCommentsVM.CommentItems.Count = m_ThreadedCommentsVM.CommentItems.Count Then
            If m_ThreadedCommentsVM.CommentItems.Any(Function(_C) _C.HasBeenEdited) Then
                m_IsCommentsUpdated = True
            End If
        End If

        If m_IsCommentsUpdated Then
            ' Goes through the ThreadedCommentsVM property, which returns the existing
            ' m_ThreadedCommentsVM instance because this handler is only attached after that
            ' instance exists.
            ThreadedCommentsVM.SaveCommentThread(False)
            ' The ID is read after the save, so it reflects the thread as saved.
            Dim newid As Integer = ThreadedCommentsVM.CommentThreadID
            ' Cleared after saving so the panel does not report unsaved changes for what was just
            ' written.
            m_ThreadedCommentsVM.PageIsDirty = False

            ' The appointment is linked only when it had no thread yet; an appointment that
            ' already has a thread keeps its existing ID. The new ID is both stored on the
            ' appointment and passed to AddOrUpdateCommentID.
            If Not m_Appointment.CommentThreadID.HasValue Then
                m_Appointment.CommentThreadID = newid
                m_Appointment.AddOrUpdateCommentID(newid)
            End If
        End If

    End Sub

#End Region

End Class

''' <summary>
''' A read-only row for a past appointment. Unlike FamilyAppointmentDetail, its date, time, clinic
''' and staff text are fixed when the row is constructed.
''' </summary>
Public Class AppointmentHistoryItem
    Inherits ViewModelBase

#Region "Member Variables"
    Private m_Family As Family
    Private m_Appointment As Model.Appointment
    Private m_Individual As Individual
    Private m_ThreadedCommentsVM As ThreadedComments
    Private m_WICStaffName As String
    Private m_ScheduledDate As String
    Private m_ScheduledTime As String
    Private m_ClinicName As String
    ''' <summary>
    ''' Set in the constructor when the appointment names neither a staff member nor a generic staff
    ''' role, so the view can show that no staff is available.
    ''' </summary>
    Private m_IsWicStaffNotAvailable As Boolean
#End Region
#Region "Constructor"
    Public Sub New(ByVal Appointment As Model.Appointment, ByVal Family As Family)
        m_Appointment = Appointment
        m_Family = Family

        ' The cache is queried with Woman when the appointment's individual is a woman. Everyone
        ' else is fetched as a Child.
        If m_Appointment.Individual.IsWoman Then
            m_Individual = Cache.Retrieve(Of Woman)(m_Appointment.IndividualID)
        Else
            m_Individual = Cache.Retrieve(Of Child)(m_Appointment.IndividualID)
        End If

        m_ScheduledDate = m_Appointment.ScheduledDate.ToShortDateString
        m_ScheduledTime = m_Appointment.ScheduledStartTime.StringValue & " to " & m_Appointment.ScheduledEndTime.StringValue
        ' The current clinic is used directly; any other clinic is looked up by ID. Either way the
        ' text is AlternateId, " - ", then ClinicName.
        If Model.Clinic.Current.ID = m_Appointment.ClinicID Then
            m_ClinicName = Model.Clinic.Current.AlternateId & " - " & Model.Clinic.Current.ClinicName
        Else
            Dim SelectedClinic As Model.Clinic = Model.Clinic.GetClinicByID(m_Appointment.ClinicID)
            m_ClinicName = SelectedClinic.AlternateId & " - " & SelectedClinic.ClinicName
        End If


        ' Staff text precedence is a specific staff member first, then a generic role, and an ID
        ' of 0 counts the same as no value. For example, WICStaffID 0 with GenericStaffRoleID 3
        ' shows the role's name. When neither applies, WICStaffName stays Nothing and the
        ' not-available flag is set.
        If m_Appointment.WICStaffID.HasValue AndAlso m_Appointment.WICStaffID.Value > 0 Then
            m_WICStaffName = m_Appointment.WICStaff.Name
        ElseIf m_Appointment.GenericStaffRoleID.HasValue AndAlso m_Appointment.GenericStaffRoleID.Value > 0 Then
            m_WICStaffName = New AppointmentModule.GenericStaffRole(m_Appointment.GenericStaffRole).Name
        Else
            m_IsWicStaffNotAvailable = True
        End If
    End Sub
#End Region

#Region "Public Properties"
    Public ReadOnly Property Appointment As Model.Appointment
        Get
            Return m_Appointment
        End Get
    End Property
    Public ReadOnly Property IndividualName() As String
        Get
            Return m_Individual.FullName
        End Get
    End Property

    Public ReadOnly Property ScheduledDate() As String
        Get
            Return m_ScheduledDate
        End Get
    End Property

    Public ReadOnly Property ScheduledTime() As String
        Get
            Return m_ScheduledTime
        End Get
    End Property

    Public ReadOnly Property AppointmentTypeName() As String
        Get
            Return m_Appointment.AppointmentType.Name
        End Get
    End Property

    Public ReadOnly Property WICStaffName() As String
        Get
            Return m_WICStaffName
        End Get
    End Property

    Public ReadOnly Property AppointmentStatus() As String
        Get
            Return m_Appointment.AppointmentStatus.Name
        End Get
    End Property

    Public ReadOnly Property ClinicName() As String
        Get
            Return m_ClinicName
        End Get
    End Property

    Public ReadOnly Property AppointmentMade() As String
        Get
            Return m_Appointment.AppointmentMadeType.Name
        End Get
    End Property

    Public ReadOnly Property IsWicStaffNotAvailable() As Boolean
        Get
            Return m_IsWicStaffNotAvailable
        End Get
    End Property
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Lazily creates the same kind of thread view model as FamilyAppointmentDetail does. No
    ''' HideButtonClicked handler is attached here, so this class never saves the thread.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If m_Appointment.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_Appointment.CommentThreadID.Value})
                    m_ThreadedCommentsVM.PageIsDirty = False
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If

            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
#End Region
End Class

''' <summary>
''' A nutrition education class as seen by one family. Only that family's attendees are listed, and
''' each is numbered for display.
''' </summary>
Public Class NutritionEducationClassDetail

#Region "Member Variables"
    Private m_Family As Family
    Private m_NutrionEducationClass As NutritionEducationClass
    Private m_Attendees As ObjectModel.ObservableCollection(Of NutritionEducationClassAttendeeDetail)
    Private m_WICStaffName As String
    Private m_ClinicName As String
    Private m_IsWicStaffNotAvailable As Boolean
#End Region

#Region "Constructor"
    Public Sub New(ByVal NutritionEducation As NutritionEducationClass, Family As Family)
        m_NutrionEducationClass = NutritionEducation
        m_Family = Family
        m_Attendees = New ObjectModel.ObservableCollection(Of NutritionEducationClassAttendeeDetail)

        ' Attendees are kept only when their FamilyID matches this family, and they are numbered
        ' from 1 in the order the class lists them. Three matching attendees get "1", "2" and "3".
        ' If none match, the collection is empty.
        Dim counter As Integer = 1
        For Each attendee In From _N In m_NutrionEducationClass.NutritionEducationClassAttendees Where _N.FamilyID = Family.ID
            Dim detail = New NutritionEducationClassAttendeeDetail(attendee, Family)
            detail.IndexCountDisplay = counter.ToString
            m_Attendees.Add(detail)
            counter = counter + 1
        Next

        ' Same clinic naming rule as AppointmentHistoryItem: the current clinic is used directly,
        ' and others are looked up by ClinicID.
        If Model.Clinic.Current.ID = m_NutrionEducationClass.ClinicID Then
            m_ClinicName = Model.Clinic.Current.AlternateId & " - " & Model.Clinic.Current.ClinicName
        Else
            Dim SelectedClinic As Model.Clinic = Model.Clinic.GetClinicByID(m_NutrionEducationClass.ClinicID)
            m_ClinicName = SelectedClinic.AlternateId & " - " & SelectedClinic.ClinicName
        End If


        ' Only a specific staff member is considered here; there is no generic-role fallback. A
        ' missing or zero WICStaffID sets the not-available flag and leaves the name Nothing.
        If m_NutrionEducationClass.WICStaffID.HasValue AndAlso m_NutrionEducationClass.WICStaffID.Value > 0 Then
            m_WICStaffName = m_NutrionEducationClass.WICStaff.Name
        Else
            m_IsWicStaffNotAvailable = True
        End If
    End Sub


#End Region

#Region "Public Properties"

    Public ReadOnly Property NutritionEducation() As NutritionEducationClass
        Get
            Return m_NutrionEducationClass
        End Get
    End Property

    Public ReadOnly Property Attendees() As ObjectModel.ObservableCollection(Of NutritionEducationClassAttendeeDetail)
        Get
            Return m_Attendees
        End Get
    End Property


    Public ReadOnly Property WICStaffName() As String
        Get
            Return m_WICStaffName
        End Get
    End Property


    Public ReadOnly Property ScheduledDate() As String
        Get
            Return m_NutrionEducationClass.ScheduledDate.ToShortDateString
        End Get
    End Property

    Public ReadOnly Property ScheduledTime() As String
        Get
            ' Computed on each read from the class's start and end time values.
            Return m_NutrionEducationClass.ScheduledStartTime.StringValue & " To " & m_NutrionEducationClass.ScheduledEndTime.StringValue
        End Get
    End Property

    Public ReadOnly Property TopicName() As String
        Get
            Return m_NutrionEducationClass.NutritionEducationTopic.Description
        End Get
    End Property

    ''' <summary>
    ''' Settable from outside, but the setter raises no change notification, so a bound view will
    ''' not see a later change on its own.
    ''' </summary>
    Public Property IsWicStaffNotAvailable() As Boolean
        Get
            Return m_IsWicStaffNotAvailable
        End Get
        Set(ByVal value As Boolean)
            m_IsWicStaffNotAvailable = value
        End Set
    End Property

    Public ReadOnly Property ClinicName() As String
        Get
            Return m_ClinicName
        End Get
    End Property

    ''' <summary>
    ''' The ICommand that is called when the Cancel button is clicked.
    ''' </summary>
    Public ReadOnly Property CancelNutritionEducationClassCommand() As Input.ICommand
        Get
            ' Enablement is taken from the family's AllowCancelAppointment, not from the class
            ' itself. A new command is built on every read.
            Return New RelayCommand(AddressOf OnCancel, AddressOf m_Family.AllowCancelAppointment)
        End Get
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' Event raised when Cancel button is clicked
    ''' </summary>
    ''' <param name="NutritionClass">The appointment that Cancel was clicked on</param>
    Public Event CancelNutritionEducationClassClicked(ByVal NutritionClass As NutritionEducationClass)
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Called when the Cancel Appointment button is clicked
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        ' The command parameter is ignored; the event carries the wrapped class.
        RaiseEvent CancelNutritionEducationClassClicked(NutritionEducation)
    End Sub
#End Region
End Class

''' <summary>
''' To hold the nutrition Class Detail
''' </summary>
Public Class NutritionEducationClassAttendeeDetail

#Region "Member Variables"

    Private m_Family As Family
    Private m_NutritionEducationClassAttendee As NutritionEducationClassAttendee
    Private m_IndividualName As String
    Private m_IndexCountDisplay As String
    Private m_Status As String
    Private m_WICCategoryDisplayText As String

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Resolves the attendee's individual from the cache and fixes the name, WIC category text and
    ''' status text once, at construction.
    ''' </summary>
    Public Sub New(ByVal ClassAttendee As NutritionEducationClassAttendee, Family As Family)

        m_NutritionEducationClassAttendee = ClassAttendee
        m_Family = Family

        Dim Individual As Individual
        ' As in AppointmentHistoryItem, women are fetched as Woman and everyone else as Child, so
        ' the cache lookup gets the matching type.
        If m_NutritionEducationClassAttendee.Individual.IsWoman Then
            Individual = Cache.Retrieve(Of Woman)(m_NutritionEducationClassAttendee.IndividualID)
        Else
            Individual = Cache.Retrieve(Of Child)(m_NutritionEducationClassAttendee.IndividualID)
        End If

        m_IndividualName = Individual.FullName
        m_WICCategoryDisplayText = Individual.GetWICCategoryName

        ' The stored status ID is cast to the status enumeration and mapped to that member's
        ' StringValue. An ID outside the four cases listed leaves m_Status as Nothing.
        Select Case CType(m_NutritionEducationClassAttendee.ctNutritionEducationStatusID, Model.AppointmentModule.NutritionEducationStatus)
            Case Model.AppointmentModule.NutritionEducationStatus.NotYetEntered
                m_Status = Model.AppointmentModule.NutritionEducationStatus.NotYetEntered.StringValue
            Case Model.AppointmentModule.NutritionEducationStatus.PostponedCancelled
                m_Status = Model.AppointmentModule.NutritionEducationStatus.PostponedCancelled.StringValue
            Case Model.AppointmentModule.NutritionEducationStatus.PreviousSession
                m_Status = Model.AppointmentModule.NutritionEducationStatus.PreviousSession.StringValue
            Case Model.AppointmentModule.NutritionEducationStatus.Attended
                m_Status = Model.AppointmentModule.NutritionEducationStatus.Attended.StringValue
        End Select


    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property IndividualName() As String
        Get
            Return m_IndividualName
        End Get
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return m_Status
        End Get
    End Property

    Public ReadOnly Property WICCategoryDisplayText() As String
        Get
            Return m_WICCategoryDisplayText
        End Get
    End Property


    ''' <summary>
    ''' Set by NutritionEducationClassDetail from its running counter after this object is
    ''' constructed, so it is Nothing until then.
    ''' </summary>
    Public Property IndexCountDisplay() As String
        Get
            Return m_IndexCountDisplay
        End Get
        Set(ByVal value As String)
            m_IndexCountDisplay = value
        End Set
    End Property

    ''' <summary>
    ''' Produces the index, " - ", the name, then the status in parentheses. An attendee numbered
    ''' "2" produces text that begins with "2 - ". If the status was never mapped, the parentheses
    ''' are empty.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return IndexCountDisplay & " - " & IndividualName & " (" & Status & ")"
    End Function
#End Region

End Class
