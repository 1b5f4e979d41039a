' Holds one bookable span of a calendar day: an ID, start and end times, a description, the event
' subtype allowed in it and its slot type, with each setter raising PropertyChanged under the
' property's name. CalendarDay filters its slots by SlotType.IsAvailable, groups them by SlotID
' and collects their EventSubType values, so those three members drive the day's availability and
' usage figures. Clone builds a separate slot, copying the plain fields and cloning the slot type
' and subtype.
Imports Tormevo.Framework

Public Class TimeSlot
    Implements IDuration
    Implements System.ComponentModel.INotifyPropertyChanged, System.ICloneable
#Region "Private variables"
    ''' <summary>
    ''' -1 marks a slot not yet given an ID; CalendarDay groups its available and overbooking slots
    ''' that share an ID and takes the longest span of each group when working out its scheduling
    ''' percentage.
    ''' </summary>
    Private m_SlotID As Integer = -1
    Private m_StartTime As DateTime
    Private m_EndTime As DateTime

    Private m_Description As String = String.Empty
    Private m_EventSubType As CalendarEventSubType
    Private m_SlotType As ICalendarSlotType
#End Region

#Region "Public Properties"

    Public Property SlotID As Integer
        Get
            Return m_SlotID
        End Get
        Set(value As Integer)
            m_SlotID = value
            RaisePropertyChanged("SlotID")
        End Set
    End Property


    Public Property StartTime As DateTime Implements IDuration.StartTime
        Get
            Return m_StartTime
        End Get
        Set
            m_StartTime = Value
            RaisePropertyChanged("StartTime")
        End Set
    End Property

    Public Property EndTime As DateTime Implements IDuration.EndTime
        Get
            Return m_EndTime
        End Get
        Set
            m_EndTime = Value
            RaisePropertyChanged("EndTime")
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(ByVal Value As String)
            m_Description = Value
            RaisePropertyChanged("Description")
        End Set
    End Property


    ''' <summary>
    ''' Type of event that is allowed to go in this time slot.
    ''' </summary>
    Public Property EventSubType As CalendarEventSubType
        Get
            Return m_EventSubType
        End Get
        Set(ByVal Value As CalendarEventSubType)
            m_EventSubType = Value
            RaisePropertyChanged("EventSubType")
        End Set
    End Property

    ''' <summary>
    ''' CalendarDay reads SlotType.IsAvailable and SlotType.PrecedenceID with no null check, so a
    ''' slot placed in a day needs a slot type set.
    ''' </summary>
    Public Property SlotType As ICalendarSlotType
        Get
            Return m_SlotType
        End Get
        Set(ByVal Value As ICalendarSlotType)
            m_SlotType = Value
            RaisePropertyChanged("SlotType")
        End Set
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Raises PropertyChanged once for each property that
    ''' Tormevo.Framework.Reflection.FindProperties returns for the runtime type, so bindings can
    ''' refresh every property with one call.
    ''' </summary>
    Public Sub RaisePropertyChanged()
        For Each _PropertyInfo As System.Reflection.PropertyInfo In Tormevo.Framework.Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(_PropertyInfo.Name))
        Next
    End Sub

    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames() As String)
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
        Next
    End Sub

#End Region

#Region "INotifyPropertyChanged implementation"

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Sub OnPropertyChanged(ByVal args As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub

#End Region


    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' IIf evaluates both arguments, so a new CalendarSlotType is built on every call; a
        ' missing slot type becomes a clone of that default, which means the copy never has a null
        ' SlotType even when the source does.
        Dim _SlotType As ICalendarSlotType = CType(IIf(SlotType Is Nothing, New CalendarSlotType(), SlotType), ICalendarSlotType)

        Dim _ClonedTimeSlot As New TimeSlot()
        _ClonedTimeSlot.SlotID = SlotID
        _ClonedTimeSlot.Description = Description
        _ClonedTimeSlot.StartTime = StartTime
        _ClonedTimeSlot.EndTime = EndTime
        _ClonedTimeSlot.SlotType = CType(_SlotType.Clone(), ICalendarSlotType)

        With _ClonedTimeSlot
            ' A null subtype stays Nothing on the copy rather than being replaced with a default.
            If (EventSubType IsNot Nothing) Then .EventSubType = CType(EventSubType.Clone(), CalendarEventSubType)
        End With

        Return _ClonedTimeSlot
    End Function

End Class
