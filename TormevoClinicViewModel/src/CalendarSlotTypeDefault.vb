Option Explicit On

Imports System.ComponentModel

''' <summary>
''' A plain slot: available, precedence 0, named "Normal". Both panel flags start False.
''' </summary>
Public Class CalendarSlotTypeDefault
    Implements ICalendarSlotType, INotifyPropertyChanged

    ''' <summary>
    ''' The fields are Protected, so a subclass may assign them directly. That skips the
    ''' PropertyChanged notification the public setters raise, so bindings would not see such a
    ''' change.
    ''' </summary>
    Protected m_IsAvailable As Boolean = True
    Protected m_PrecedenceID As Integer = 0
    Protected m_Name As String = "Normal"

    Protected m_EffectsAvailabilityPanel As Boolean
    Protected m_EffectsEventsPanel As Boolean
    Protected m_IsConflictingTimeslot As Boolean = False

    ''' <summary>
    ''' DisplayText has no initializer, so it is Nothing until set, and Clone passes that Nothing on
    ''' unchanged.
    ''' </summary>
    Protected m_DisplayText As String

    Public Property PrecedenceID() As Integer Implements ICalendarSlotType.PrecedenceID
        Get
            Return m_PrecedenceID
        End Get
        Set(ByVal value As Integer)
            ' Every setter stores the value and notifies without comparing it to the old one, so
            ' assigning the same value still raises PropertyChanged.
            m_PrecedenceID = value
            ' The string must match the property name exactly, since bindings match on that name.
            RaisePropertyChanged("PrecedenceID")
        End Set
    End Property

    Public Property Name() As String Implements ICalendarSlotType.Name
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    ''' <summary>
    ''' Tells us if this is a default slot type for the facility, or a designated slot type.
    ''' </summary>
    Public Property IsAvailable As Boolean Implements ICalendarSlotType.IsAvailable
        Get
            Return m_IsAvailable
        End Get
        Set(value As Boolean)
            m_IsAvailable = value
            RaisePropertyChanged("IsAvailable")
        End Set
    End Property

    Public Property EffectsAvailabilityPanel As Boolean Implements ICalendarSlotType.EffectsAvailabilityPanel
        Get
            Return m_EffectsAvailabilityPanel
        End Get
        Set(value As Boolean)
            m_EffectsAvailabilityPanel = value
            RaisePropertyChanged("EffectsAvailabilityPanel")
        End Set
    End Property

    Public Property DisplayText As String Implements ICalendarSlotType.DisplayText
        Get
            Return m_DisplayText
        End Get
        Set(value As String)
            m_DisplayText = value
            RaisePropertyChanged("DisplayText")
        End Set
    End Property

    Public Property EffectsEventsPanel As Boolean Implements ICalendarSlotType.EffectsEventsPanel
        Get
            Return m_EffectsEventsPanel
        End Get
        Set(value As Boolean)
            m_EffectsEventsPanel = value
            RaisePropertyChanged("EffectsEventsPanel")
        End Set
    End Property

    Public Property IsConflictingTimeslot As Boolean Implements ICalendarSlotType.IsConflictingTimeslot
        Get
            Return m_IsConflictingTimeslot
        End Get
        Set(value As Boolean)
            m_IsConflictingTimeslot = value
            RaisePropertyChanged("IsConflictingTimeslot")
        End Set
    End Property

    ''' <summary>
    ''' Handlers receive this instance as sender and the changed property's name in e.PropertyName.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises one notification per property that FindProperties reports for the runtime type,
    ''' so bindings re-read everything at once.
    ''' </summary>
    Public Sub RaisePropertyChanged()
        ' GetType returns the runtime type rather than CalendarSlotTypeDefault, so a subclass's
        ' extra properties are announced too.
        Dim mType As Type = Me.GetType()
        ' Each member's Name becomes the PropertyName of its own notification, in the order
        ' FindProperties yields them.
        For Each Member In Tormevo.Framework.Reflection.FindProperties(mType)
            OnPropertyChanged(New PropertyChangedEventArgs(Member.Name))
        Next
    End Sub

    Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
        ' Each name gets its own event, in the order given; a call with no names raises nothing.
        For Each Name As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(Name))
        Next
    End Sub

    Protected Sub OnPropertyChanged(args As PropertyChangedEventArgs)
        ' RaiseEvent does nothing when no handler is attached, so no null check is needed here.
        RaiseEvent PropertyChanged(Me, args)
    End Sub

    ''' <summary>
    ''' Always builds a CalendarSlotTypeDefault. IsConflictingTimeslot is not copied, so the
    ''' clone has False.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' The initializer goes through the public setters, so each assignment raises
        ' PropertyChanged on the new object, but no handler can be attached to it yet, so none are
        ' heard.
        Return New CalendarSlotTypeDefault() With {.Name = Me.Name, .PrecedenceID = Me.PrecedenceID,
                                                   .IsAvailable = Me.IsAvailable, .EffectsAvailabilityPanel = Me.EffectsAvailabilityPanel,
                                                   .EffectsEventsPanel = Me.EffectsEventsPanel, .DisplayText = Me.DisplayText}
    End Function
End Class
