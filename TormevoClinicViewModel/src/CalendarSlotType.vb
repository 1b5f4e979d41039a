''' <summary>
''' Holds the settings for one kind of calendar timeslot as a bindable object. Each setter stores
''' the new value and then raises PropertyChanged under the property's name, without checking
''' whether the value changed. A new instance starts as an available slot named "Available" with
''' precedence 0 and no conflict flag. Clone builds an independent copy through the same setters.
''' </summary>
Public Class CalendarSlotType
    Inherits NotifyPropertyChangedBase
    Implements ICalendarSlotType

    Public Sub New()
        MyBase.New()
    End Sub
    Private m_PrecedenceID As Int32 = 0
    Property PrecedenceID As Int32 Implements ICalendarSlotType.PrecedenceID
        Get
            Return m_PrecedenceID
        End Get
        Set(ByVal value As Int32)
            m_PrecedenceID = value
            ' The string passed to RaisePropertyChanged must match the property name exactly, or
            ' bound views will not refresh; the same applies to every setter below.
            RaisePropertyChanged("PrecedenceID")
        End Set
    End Property
    Private m_Name As String = "Available"
    Public Property Name As String Implements ICalendarSlotType.Name
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Private m_IsAvailable As Boolean = True
    Public Property IsAvailable As Boolean Implements ICalendarSlotType.IsAvailable
        Get
            Return m_IsAvailable
        End Get
        Set(ByVal value As Boolean)
            m_IsAvailable = value
            RaisePropertyChanged("IsAvailable")
        End Set
    End Property

    Private m_EffectsAvailabilityPanel As Boolean
    Public Property EffectsAvailabilityPanel As Boolean Implements ICalendarSlotType.EffectsAvailabilityPanel
        Get
            Return m_EffectsAvailabilityPanel
        End Get
        Set(ByVal value As Boolean)
            m_EffectsAvailabilityPanel = value
            RaisePropertyChanged("EffectsAvailabilityPanel")
        End Set
    End Property

    Private m_EffectsEventsPanel As Boolean
    Public Property EffectsEventsPanel As Boolean Implements ICalendarSlotType.EffectsEventsPanel
        Get
            Return m_EffectsEventsPanel
        End Get
        Set(ByVal value As Boolean)
            m_EffectsEventsPanel = value
            RaisePropertyChanged("EffectsEventsPanel")
        End Set
    End Property

    ''' <summary>
    ''' Unlike Name, this starts as Nothing, and Clone copies whatever value it holds.
    ''' </summary>
    Private m_DisplayText As String
    'Display text for a timeslot type that is different than the simple name
    Public Property DisplayText As String Implements ICalendarSlotType.DisplayText
        Get
            Return m_DisplayText
        End Get
        Set(value As String)
            m_DisplayText = value
            RaisePropertyChanged("DisplayText")
        End Set
    End Property

    Private m_IsConflicting As Boolean = False
    Public Property IsConflictingTimeslot As Boolean Implements ICalendarSlotType.IsConflictingTimeslot
        Get
            Return m_IsConflicting
        End Get
        Set(value As Boolean)
            m_IsConflicting = value
            RaisePropertyChanged("IsConflictingTimeslot")
        End Set
    End Property

    ''' <summary>
    ''' Returns Name rather than DisplayText, so any list that falls back on ToString shows the
    ''' plain name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Implementing ICloneable.Clone here requires ICalendarSlotType to inherit ICloneable. Every
    ''' property is copied through its setter, so a property added later must also be added to this
    ''' initializer, or copies will revert it to its default.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return New CalendarSlotType() With {
            .Name = Name,
            .PrecedenceID = PrecedenceID,
            .IsAvailable = IsAvailable,
            .EffectsAvailabilityPanel = EffectsAvailabilityPanel,
            .EffectsEventsPanel = EffectsEventsPanel,
            .IsConflictingTimeslot = IsConflictingTimeslot,
            .DisplayText = DisplayText
        }
    End Function
End Class
