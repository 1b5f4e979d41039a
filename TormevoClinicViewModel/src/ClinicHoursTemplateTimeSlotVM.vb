''' <summary>
''' One time slot of a clinic hours template: its day of the week and start and end times.
''' </summary>
Public Class ClinicHoursTemplateTimeSlotVM
    Inherits ViewModelBase

    ''' <summary>
    ''' The wrapped model; every property reads and writes it directly, so edits land on the model
    ''' with no copy kept here.
    ''' </summary>
    Private m_ClinicHoursTemplateTimeSlot As Model.ClinicHoursTemplateTimeSlot

    Public Sub New(ClinicHoursTemplateTimeSlot As Model.ClinicHoursTemplateTimeSlot)
        m_ClinicHoursTemplateTimeSlot = ClinicHoursTemplateTimeSlot
    End Sub

    Public ReadOnly Property ClinicHoursTemplateTimeSlotModel As Model.ClinicHoursTemplateTimeSlot
        Get
            Return m_ClinicHoursTemplateTimeSlot
        End Get
    End Property

    Public Property DayOfWeek As DayOfWeek
        Get
            ' A model value of Nothing reads as Sunday, the default DayOfWeek.
            Return m_ClinicHoursTemplateTimeSlot.DayOfWeek.GetValueOrDefault()
        End Get
        Set(value As DayOfWeek)
            ' Unlike the time setters, this one neither sets PageIsDirty nor raises
            ' PropertyChanged.
            m_ClinicHoursTemplateTimeSlot.DayOfWeek = value
        End Set
    End Property

    Public Property StartTime As TimeSpan?
        Get
            Return m_ClinicHoursTemplateTimeSlot.StartTime
        End Get
        Set(value As TimeSpan?)
            m_ClinicHoursTemplateTimeSlot.StartTime = value
            PageIsDirty = True
            ' StartTimeString is computed from StartTime, so its change is raised too for bound
            ' views to refresh.
            RaisePropertyChanged(NameOf(StartTime), NameOf(StartTimeString))
        End Set
    End Property

    Public Property EndTime As TimeSpan?
        Get
            Return m_ClinicHoursTemplateTimeSlot.EndTime
        End Get
        Set(value As TimeSpan?)
            m_ClinicHoursTemplateTimeSlot.EndTime = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(EndTime), NameOf(EndTimeString))
        End Set
    End Property

    ''' <summary>The start as "hh:mm tt" (13:30 gives "01:30 PM"); empty when there is none.</summary>
    Public ReadOnly Property StartTimeString As String
        Get
            Return TimeString(StartTime)
        End Get
    End Property

    Public ReadOnly Property EndTimeString As String
        Get
            ' Uses the same format as StartTimeString and is empty when EndTime is Nothing.
            Return TimeString(EndTime)
        End Get
    End Property

    ''' <summary>Both times are given and the slot ends after it starts.</summary>
    Public ReadOnly Property AreTimeSlotsValid As Boolean
        Get
            ' Equal times fail: 09:00 to 09:00 is invalid, while 09:00 to 09:30 is valid.
            Return StartTime.HasValue AndAlso EndTime.HasValue AndAlso StartTime.Value < EndTime.Value
        End Get
    End Property

    Private Shared Function TimeString(Time As TimeSpan?) As String
        ' Adding the span to today turns it into a clock time for formatting; a span of 25 hours
        ' shows as "01:00 AM".
        Return If(Time.HasValue, Date.Today.Add(Time.Value).ToString("hh:mm tt"), String.Empty)
    End Function

End Class
