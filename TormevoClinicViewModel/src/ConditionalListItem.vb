' Holds a value of type ValueType together with a display name and an Apply flag. Changes are
' reported in two ways: PropertyChanged for bindings, and the item's own ValueChanged and
' AppliedChanged events. Value is read-only, so ItemValue is the only writable route to the same
' field.
Imports System.Windows

Public Class ConditionalListItem(Of ValueType)

    Inherits NotifyPropertyChangedBase

#Region "Properties"

    Private m_Value As ValueType
    ReadOnly Property Value As ValueType
        Get
            Return m_Value
        End Get
    End Property

    Private m_Name As String
    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Private m_Apply As Boolean
    Public Property Apply As Boolean
        Get
            Return m_Apply
        End Get
        Set(value As Boolean)
            ' AppliedChanged fires only when the flag actually flips, so setting True twice raises
            ' it once. PropertyChanged for Apply is raised on every assignment, even when nothing
            ' changed.
            If m_Apply <> value Then
                m_Apply = value
                RaiseEvent AppliedChanged(Me)
            End If
            RaisePropertyChanged("Apply")
        End Set
    End Property

#End Region

#Region "Events"

    Delegate Sub ValueChangedEventHandler(ByRef sender As Object)
    Public Event ValueChanged As ValueChangedEventHandler

    Event AppliedChanged(Sender As Object)

#End Region

#Region "Value setting"

    ''' <summary>
    ''' Sets the value the item stands for (what Value reads) when the item is built, raising
    ''' ValueChanged and a change of Value.
    ''' </summary>
    Public Property ItemValue As ValueType
        Get
            Return m_Value
        End Get
        Set(value As ValueType)
            ' ValueChanged is raised before PropertyChanged for Value, so event handlers already
            ' see the new value when bindings are told to refresh.
            m_Value = value
            RaiseEvent ValueChanged(Me)
            RaisePropertyChanged("Value")
        End Set
    End Property

#End Region

End Class
