' Models one weekday's vendor opening hours as optional start and end times, plus flags for open
' 24 hours or closed. Choosing 24 hours or Closed clears both times and disables the competing
' controls. The setters write the backing fields directly and then raise notifications for every
' affected name in one call. StartTimeHour and EndTimeHour expose the times as whole minutes since
' midnight, converting both ways. Setting either time also re-notifies the other time when it has
' a value, so bindings on both ends re-read together.
Imports Tormevo.Framework

Public Class VendorHoursOfOperation
    Inherits ViewModelBase
    ''' <summary>
    ''' Numbering runs Sunday=0 to Saturday=6, the same as System.DayOfWeek. Inside this class, the
    ''' name refers to this nested enum.
    ''' </summary>
    Public Enum DayOfWeek As Byte
        Sunday = 0
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
    End Enum
    Private m_ID As Integer
    Private m_DayOfWeek As DayOfWeek
    ''' <summary>
    ''' The ID and Day setters raise no change notification.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property Day As DayOfWeek
        Get
            Return m_DayOfWeek
        End Get
        Set(ByVal value As DayOfWeek)
            m_DayOfWeek = value
        End Set
    End Property
    Public Property EndTimeHour() As Integer?
        Get
            If EndTime Is Nothing Then
                Return Nothing
            End If
            ' The result is total minutes, not hours, so 9:30 gives 570 and a time past a day
            ' keeps counting, with 25:00 giving 1500.
            Return CInt(Math.Floor(EndTime.Value.TotalMinutes))
        End Get
        Set(ByVal value As Integer?)
            If value Is Nothing OrElse Not value.HasValue Then
                EndTime = Nothing
            Else
                Dim minutes As Integer = CInt(value)
                ' The minutes are split into hours and minutes, so 570 becomes 9 h 30 min.
                ' Negative input uses truncating division, so -90 becomes -1 h -30 min.
                EndTime = New TimeSpan(minutes \ 60, minutes Mod 60, 0)
            End If
            Me.RaisePropertyChanged("EndTime", "EndTimeHour")
        End Set
    End Property
    Public Property StartTimeHour() As Integer?
        Get
            If StartTime Is Nothing Then
                Return Nothing
            End If
            Return CInt(Math.Floor(StartTime.Value.TotalMinutes))
        End Get
        Set(ByVal value As Integer?)
            If value Is Nothing OrElse Not value.HasValue Then
                StartTime = Nothing
            Else
                Dim minutes As Integer = CInt(value)
                StartTime = New TimeSpan(minutes \ 60, minutes Mod 60, 0)
            End If
            ProcessPropertyChanged(False, "StartTime", "StartTimeHour")
        End Set
    End Property
    Private m_TwentyFourHours As Boolean = False
    Public Property TwentyFourHours As Boolean
        Get
            Return m_TwentyFourHours
        End Get
        Set(ByVal value As Boolean)
            m_TwentyFourHours = value
            ' The backing fields are written directly, skipping the StartTime and EndTime setters,
            ' so all notifications come from the one call below. Only the Closed control and the
            ' hours are disabled here.
            If value Then
                m_HoursEnabled = False
                m_ClosedEnabled = False
                m_EndTime = Nothing
                m_StartTime = Nothing
            Else
                m_HoursEnabled = True
                m_ClosedEnabled = True
            End If
            ProcessPropertyChanged(False, "TwentyFourHours", "HoursEnabled", "ClosedEnabled", "EndTime", "StartTime", "EndTimeHour", "StartTimeHour")
        End Set
    End Property

    Private m_IsCopyVisible As Boolean = True
    Public Property IsCopyVisible As Boolean
        Get
            Return m_IsCopyVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsCopyVisible = value
            RaisePropertyChanged("IsCopyVisible")
        End Set
    End Property

    Private m_Closed As Boolean = False
    Public Property Closed As Boolean
        Get
            Return m_Closed
        End Get
        Set(ByVal value As Boolean)
            m_Closed = value
            ' This mirrors TwentyFourHours: marking the day closed disables the hours and the
            ' 24-hour control and clears both times. Unmarking re-enables them without restoring
            ' the cleared times.
            If value Then
                m_HoursEnabled = False
                m_TwentyFourHoursEnabled = False
                m_EndTime = Nothing
                m_StartTime = Nothing
            Else
                m_HoursEnabled = True
                m_TwentyFourHoursEnabled = True
            End If
            ProcessPropertyChanged(False, "Closed", "HoursEnabled", "TwentyFourHoursEnabled", "EndTime", "StartTime", "EndTimeHour", "StartTimeHour")
        End Set
    End Property
    Private m_StartTime As TimeSpan?
    Public Property StartTime As TimeSpan?
        Get
            Return m_StartTime
        End Get
        Set(ByVal value As TimeSpan?)
            m_StartTime = value
            ProcessPropertyChanged(False, "StartTime", "StartTimeHour")
            ' EndTime is re-raised only when set, so views bound to it re-read it after the start
            ' changes.
            If m_EndTime.HasValue Then ProcessPropertyChanged(False, "EndTime")
        End Set
    End Property

    Private m_EndTime As TimeSpan?
    Public Property EndTime As TimeSpan?
        Get
            Return m_EndTime
        End Get
        Set(ByVal value As TimeSpan?)
            m_EndTime = value
            ProcessPropertyChanged(False, "EndTime", "EndTimeHour")
            ' This is the counterpart to the StartTime setter: StartTime is re-notified only when
            ' it holds a value.
            If m_StartTime.HasValue Then ProcessPropertyChanged(False, "StartTime")
        End Set
    End Property

    ''' <summary>
    ''' The enabled flags' own setters raise nothing, so views learn of changes only through the
    ''' TwentyFourHours and Closed setters, which raise these names.
    ''' </summary>
    Private m_HoursEnabled As Boolean = True
    Public Property HoursEnabled As Boolean
        Get
            Return m_HoursEnabled
        End Get
        Set(ByVal value As Boolean)
            m_HoursEnabled = value
        End Set
    End Property

    Private m_ClosedEnabled As Boolean = True
    Public Property ClosedEnabled As Boolean
        Get
            Return m_ClosedEnabled
        End Get
        Set(ByVal value As Boolean)
            m_ClosedEnabled = value
        End Set
    End Property

    Private m_TwentyFourHoursEnabled As Boolean = True
    Public Property TwentyFourHoursEnabled As Boolean
        Get
            Return m_TwentyFourHoursEnabled
        End Get
        Set(ByVal value As Boolean)
            m_TwentyFourHoursEnabled = value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ByVal day As DayOfWeek)
        ' Me is needed because VB names are case-insensitive, so the bare name day would refer to
        ' the parameter, not the property.
        Me.Day = day
    End Sub
End Class
