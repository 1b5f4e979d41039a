' Wraps clinic holiday and default hours-of-operation model objects for data binding. Each view
' model keeps its model and writes edits straight into it, then sets PageIsDirty and raises change
' notifications. ClinicHolidayVM classifies a holiday as State, Local Agency or Clinic from which
' owner IDs are filled in, and decides whether deletion is offered. It also publishes date changes
' through the event aggregator. ClinicDefaultHoursOfOperationVM treats a zero-tick TimeSpan as no
' time: its Selected times feed StartTime and EndTime, and AreTimeSlotsValid needs both times with
' the start before the end.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Transactions
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class ClinicHolidayVM
    Inherits ViewModelBase

    Private m_HolidayModel As Model.Holiday
    ''' <summary>
    ''' Kept apart from the model, so a cleared date can show as empty while the model keeps its
    ''' last real date.
    ''' </summary>
    Private m_HolidayDate As Date?
    Private m_Level As String

    ''' <summary>
    ''' The three checks cannot match together because they differ in which of ClinicID and
    ''' LocalAgencyID are set. If none matches, for example when StateAgencyID is 0 or only ClinicID
    ''' is set, Level stays Nothing.
    ''' </summary>
    Sub New(ByVal HolidayModel As Model.Holiday)
        Me.m_HolidayModel = HolidayModel
        Me.m_HolidayDate = m_HolidayModel.HolidayDate
        If IsStateHoliday() Then
            Level = "State"
        End If
        If IsLocalAgencyHoliday() Then
            Level = "Local Agency"
        End If
        If IsClinicHoliday() Then
            Level = "Clinic"
        End If
    End Sub

    ''' <summary>
    ''' A new holiday starts at clinic level, so IsDeleteVisible then depends only on
    ''' AllowLocalHolidays. m_HolidayDate stays Nothing until a date is set.
    ''' </summary>
    Sub New()
        m_HolidayModel = New Tormevo.Model.Holiday()
        Level = "Clinic"
    End Sub

    Public ReadOnly Property HolidayModel() As Model.Holiday
        Get
            Return m_HolidayModel
        End Get
    End Property

    Public Property HolidayDate() As Date?
        Get
            Return m_HolidayDate
        End Get
        Set(ByVal value As Date?)
            m_HolidayDate = value
            ' A cleared value leaves the model's date unchanged; listeners to the published event
            ' still receive Nothing.
            If m_HolidayDate.HasValue Then
                Me.m_HolidayModel.HolidayDate = m_HolidayDate.Value
            End If
            PageIsDirty = True
            RaisePropertyChanged("HolidayDate")
            EventAggregatorservice.EventService.GetEvent(Of ClinicDefaultSettings.HolidayDateUpdated)().Publish((value))
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_HolidayModel.Name
        End Get
        Set(ByVal value As String)
            m_HolidayModel.Name = value
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Level() As String
        Get
            Return m_Level
        End Get
        Set(ByVal value As String)
            m_Level = value
            ' IsDeleteVisible reads m_Level, so it is notified together with Level. Changing Level
            ' does not set PageIsDirty.
            RaisePropertyChanged("Level", "IsDeleteVisible")
        End Set
    End Property

    Public ReadOnly Property IsDeleteVisible As Boolean
        Get
            ' True only when local holidays are allowed and the holiday is clinic-level, either by
            ' Level or by having both ClinicID and LocalAgencyID set. State and local agency
            ' holidays hide the delete option.
            If Tormevo.Model.SystemConfiguration.Current.AllowLocalHolidays And (Me.m_Level = "Clinic" OrElse IsClinicHoliday()) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ownership is read from which IDs are Nothing: state has neither ClinicID nor LocalAgencyID,
    ''' local agency has only LocalAgencyID, and clinic has both. All three also need a nonzero
    ''' StateAgencyID.
    ''' </summary>
    Private Function IsStateHoliday() As Boolean
        Return Nothing Is m_HolidayModel.ClinicID AndAlso Nothing Is m_HolidayModel.LocalAgencyID AndAlso m_HolidayModel.StateAgencyID <> 0
    End Function

    Private Function IsLocalAgencyHoliday() As Boolean
        Return Nothing Is m_HolidayModel.ClinicID AndAlso Nothing IsNot m_HolidayModel.LocalAgencyID AndAlso m_HolidayModel.StateAgencyID <> 0
    End Function

    Private Function IsClinicHoliday() As Boolean
        Return Nothing IsNot m_HolidayModel.ClinicID AndAlso Nothing IsNot m_HolidayModel.LocalAgencyID AndAlso m_HolidayModel.StateAgencyID <> 0
    End Function
End Class

Public Class ClinicDefaultHoursOfOperationVM
    Inherits ViewModelBase

    Private m_ClinicDefaultHoursOfOperationModel As ClinicDefaultHoursOfOperation
    Private m_SelectedStartTime As TimeSpan?
    Private m_SelectedEndTime As TimeSpan?

    ''' <summary>
    ''' A zero-tick time in the model means no time was chosen, so the Selected fields stay Nothing.
    ''' </summary>
    Sub New(ByVal clinicHoursTemplateTimeSlotModel As ClinicDefaultHoursOfOperation)
        Me.m_ClinicDefaultHoursOfOperationModel = clinicHoursTemplateTimeSlotModel
        If Me.m_ClinicDefaultHoursOfOperationModel.StartTime.Ticks > 0 Then
            m_SelectedStartTime = Me.m_ClinicDefaultHoursOfOperationModel.StartTime
        End If
        If Me.m_ClinicDefaultHoursOfOperationModel.EndTime.Ticks > 0 Then
            m_SelectedEndTime = Me.m_ClinicDefaultHoursOfOperationModel.EndTime
        End If
    End Sub
    Sub New()
        m_ClinicDefaultHoursOfOperationModel = New ClinicDefaultHoursOfOperation()
    End Sub

    Public ReadOnly Property ClinicDefaultHoursOfOperationModel() As ClinicDefaultHoursOfOperation
        Get
            Return m_ClinicDefaultHoursOfOperationModel
        End Get
    End Property

    Public ReadOnly Property StartTimeString As String
        Get

            ' Zero and negative ticks both give an empty string.
            If (Me.StartTime.HasValue AndAlso Me.StartTime.Value.Ticks > 0) Then
                Return Me.StartTime.Value.StringValue
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property EndTimeString As String
        Get
            If (Me.EndTime.HasValue AndAlso Me.EndTime.Value.Ticks > 0) Then
                Return Me.EndTime.Value.StringValue
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_ClinicDefaultHoursOfOperationModel.ID
        End Get
    End Property

    Public Property SelectedStartTime As TimeSpan?
        Get
            Return m_SelectedStartTime
        End Get
        Set(ByVal value As TimeSpan?)
            ' Passing the value through StartTime stores it in the model, where Nothing or a
            ' non-positive time is saved as zero.
            m_SelectedStartTime = value
            If value.HasValue Then
                StartTime = value.Value
            Else
                StartTime = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectedStartTime")
        End Set
    End Property

    Public Property SelectedEndTime As TimeSpan?
        Get
            Return m_SelectedEndTime
        End Get
        Set(ByVal value As TimeSpan?)
            m_SelectedEndTime = value
            If value.HasValue Then
                EndTime = value.Value
            Else
                EndTime = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectedEndTime")
        End Set
    End Property

    Public Property StartTime As TimeSpan?

        Get
            If (Me.m_ClinicDefaultHoursOfOperationModel.StartTime.Ticks = 0) Then
                Return Nothing
            Else
                Return Me.m_ClinicDefaultHoursOfOperationModel.StartTime
            End If
        End Get
        Set(value As TimeSpan?)
            ' A value of Nothing always clears the stored time. Negative or zero values are
            ' stored as zero, which StartTime reads back as not set.
            If (Not value.HasValue OrElse Me.m_ClinicDefaultHoursOfOperationModel.StartTime <> value.Value) Then
                If (value.HasValue AndAlso value.Value.Ticks > 0) Then
                    Me.m_ClinicDefaultHoursOfOperationModel.StartTime = value.Value
                Else
                    Me.m_ClinicDefaultHoursOfOperationModel.StartTime = New TimeSpan()
                End If
            End If
            ' Raised even when the stored time did not change; StartTime itself is not notified.
            RaisePropertyChanged("StartTimeString")
        End Set
    End Property

    Public Property EndTime As TimeSpan?

        Get
            If (Me.m_ClinicDefaultHoursOfOperationModel.EndTime.Ticks = 0) Then
                Return Nothing
            Else
                Return Me.m_ClinicDefaultHoursOfOperationModel.EndTime
            End If
        End Get
        Set(value As TimeSpan?)
            ' Follows the same rules as StartTime: Nothing or a non-positive time stores zero,
            ' which reads back as Nothing.
            If (Not value.HasValue OrElse Me.m_ClinicDefaultHoursOfOperationModel.EndTime <> value.Value) Then
                If (value.HasValue AndAlso value.Value.Ticks > 0) Then
                    Me.m_ClinicDefaultHoursOfOperationModel.EndTime = value.Value
                Else
                    Me.m_ClinicDefaultHoursOfOperationModel.EndTime = New TimeSpan()
                End If
            End If
            RaisePropertyChanged("EndTimeString")
        End Set
    End Property

    Private Function ValidateStartTime() As Boolean
        ' The lifted comparison yields Nothing when either time is missing, and GetValueOrDefault
        ' turns that into False, so a missing time passes. Start 9:00 with end 17:00 gives False
        ' and passes, while 17:00 with 9:00, or two equal times, fail.
        Return (Me.StartTime >= Me.EndTime).GetValueOrDefault() = False
    End Function

    Private Function ValidateEndTime() As Boolean
        ' Mirrors ValidateStartTime from the end side, so it passes and fails on the same inputs.
        Return (Me.EndTime <= Me.StartTime).GetValueOrDefault() = False
    End Function

    ''' <summary>
    ''' Both times must be present because the two checks alone let a missing time through. For
    ''' example, 9:00 to 17:00 gives True, and 9:00 with no end gives False.
    ''' </summary>
    Public Function AreTimeSlotsValid() As Boolean
        Return (Me.StartTime.HasValue AndAlso Me.EndTime.HasValue AndAlso
            ValidateStartTime() AndAlso ValidateEndTime())
    End Function
End Class
