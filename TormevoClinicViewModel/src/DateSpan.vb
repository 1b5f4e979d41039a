Imports System.ComponentModel
Imports Tormevo.Framework

Public Class DateSpan : Implements IDuration : Implements INotifyPropertyChanged
#Region " Constructor "
    Public Sub New()
        ' Local time at construction; changing CreationDate raises no PropertyChanged.
        Me.CreationDate = Now()
    End Sub
#End Region
#Region " Properties "
    ''' <summary>
    ''' The start of the time period that this calendar summary applies to
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StartTime() As Date Implements IDuration.StartTime
        Get
            Return m_StartTime
        End Get
        Set(ByVal value As Date)
            m_StartTime = value
            RaisePropertyChanged("StartTime")
        End Set
    End Property
    Private m_StartTime As Date
    ''' <summary>
    ''' The ending point of the time period that this calendar summary applies to
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EndTime() As Date Implements IDuration.EndTime
        Get
            Return m_EndTime
        End Get
        Set(ByVal value As Date)
            m_EndTime = value
            RaisePropertyChanged("EndTime")
        End Set
    End Property
    Private m_EndTime As Date
#End Region

#Region " Properties "

    ''' <summary>
    ''' holds the creation date for this Node.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CreationDate() As Date
        Get
            Return m_CreationDate
        End Get
        Set(ByVal value As Date)
            m_CreationDate = value
        End Set
    End Property
    Private m_CreationDate As Date
#End Region


#Region " Property Changed EVENT "
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged()
        For Each _property As System.Reflection.PropertyInfo In Tormevo.Framework.Reflection.FindProperties(Me.GetType())
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(_property.Name))
        Next
    End Sub
    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames() As String)
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next
    End Sub
    Protected Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub
#End Region

#Region " Methods "
    Public Sub SetDuration(ByVal SourceDuration As IDuration)
        ' Fields are written directly so one RaiseDatesChanged reports both ends together, and
        ' listeners never see a span with only one end changed.
        m_StartTime = SourceDuration.StartTime
        m_EndTime = SourceDuration.EndTime
        RaiseDatesChanged()
    End Sub
    ''' <summary>
    ''' There is no ordering check; an EndTime at or before StartTime is stored as given.
    ''' </summary>
    Public Sub SetDuration(ByVal StartTime As Date, ByVal EndTime As Date)
        m_StartTime = StartTime
        m_EndTime = EndTime
        RaiseDatesChanged()
    End Sub
    ''' <summary>
    ''' Span the given time for 1 month
    ''' </summary>
    ''' <param name="Year">Year to span</param>
    ''' <param name="Month">Month to span</param>
    ''' <remarks></remarks>
    Public Sub SpanMonth(ByVal Year As Integer, ByVal Month As MonthsOfYear)
        ' CInt passes the enum's underlying value straight through as the month number.
        SpanMonth(Year, CInt(Month))
    End Sub
    Public Sub SpanMonth(ByVal Year As Integer, ByVal Month As Integer)
        ' Month must be 1 to 12, or DateTime throws ArgumentOutOfRangeException. Example: month 2
        ' starts at midnight on 1 February and ends at midnight on 1 March, so the whole last day
        ' of February is included.
        m_StartTime = New DateTime(Year, Month, 1)
        m_EndTime = m_StartTime.AddMonths(1)
        RaiseDatesChanged()
    End Sub
    ''' <summary>
    ''' Span the given time for one year
    ''' </summary>
    ''' <param name="Year">Year to span</param>
    ''' <remarks>defaults to first day of calendar</remarks>
    Public Sub SpanYear(ByVal Year As Integer)
        m_StartTime = New DateTime(Year, 1, 1)
        m_EndTime = m_StartTime.AddYears(1)
        RaiseDatesChanged()
    End Sub
    ''' <summary>
    ''' Span the given time for one year
    ''' </summary>
    ''' <param name="Year">Year to span</param>
    ''' <remarks>defaults to first day of calendar</remarks>
    Public Sub SpanYear(ByVal Year As Integer, ByVal Month As MonthsOfYear, ByVal day As Integer)
        SpanYear(Year, CInt(Month), day)
    End Sub
    ''' <summary>
    ''' Span the given time for one year
    ''' </summary>
    ''' <param name="Year">Year to span</param>
    ''' <remarks>defaults to first day of calendar</remarks>
    Public Sub SpanYear(ByVal Year As Integer, ByVal Month As Integer, ByVal day As Integer)
        ' AddYears keeps month and day but clamps 29 February to 28 February in a non-leap year;
        ' an invalid day throws ArgumentOutOfRangeException.
        m_StartTime = New DateTime(Year, Month, day)
        m_EndTime = m_StartTime.AddYears(1)
        RaiseDatesChanged()
    End Sub
    ''' <summary>
    ''' Span the given time for one year
    ''' </summary>
    ''' <param name="Year">Year to span</param>
    ''' <remarks>defaults to first day of month and start of year</remarks>
    Public Sub SpanYear(ByVal Year As Integer, ByVal Month As MonthsOfYear)
        SpanYear(Year, Month, 1)
    End Sub
    ''' <summary>
    ''' Span the given time for one year
    ''' </summary>
    ''' <param name="Year">Year to span</param>
    ''' <remarks></remarks>
    Public Sub SpanYear(ByVal Year As Integer, ByVal Month As Integer)
        SpanYear(Year, Month, 1)
    End Sub

    Public Function DateFallsBetween(ByVal CompareDate As Date) As Boolean
        ' Half-open: StartTime counts and EndTime does not, so back-to-back spans from SpanMonth
        ' or SpanYear never share an instant. If EndTime is not after StartTime, no date matches.
        Return CompareDate >= Me.StartTime And CompareDate < Me.EndTime
    End Function
    ''' <summary>
    ''' Makes the PropertyChanged event fire freshing all known bindings to this object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaiseDatesChanged()
        RaisePropertyChanged("StartTime", "EndTime")
    End Sub
#End Region


End Class
