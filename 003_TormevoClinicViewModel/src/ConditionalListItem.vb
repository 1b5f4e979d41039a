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
            ' AppliedChanged fires only when the value actually changes, but
            ' PropertyChanged("Apply") fires on every set, so bindings refresh even when the same
            ' value is assigned again.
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

End Class
