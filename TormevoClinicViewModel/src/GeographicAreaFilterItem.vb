' Presents a geographic area as a filter entry with an ID, a name and a Selected flag, each setter
' announcing its change by property name. Assigning Selected also raises
' GeographicAreaSelectionChanged. No constructor here attaches a handler, so callers subscribe
' themselves, and with no subscribers the raise does nothing.
Option Explicit On
Option Strict On

Imports Tormevo.Model

Imports System.Windows

Public Class GeographicAreaFilterItem
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' ID and Name are copied once, so later edits to the area object are not reflected here.
    ''' </summary>
    Public Sub New( _
        ByVal GeographicArea As Model.GeographicArea _
    )
        m_ID = GeographicArea.ID
        m_Name = GeographicArea.Name

    End Sub

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal value As Boolean)

            m_Selected = value
            RaisePropertyChanged("Selected")

            ' Comes after the PropertyChanged call and fires whether or not the flag actually
            ' changed.
            RaiseEvent GeographicAreaSelectionChanged()
        End Set
    End Property

    Private m_ID As Integer
    Private m_Name As String
    Private m_Selected As Boolean

    Public Event GeographicAreaSelectionChanged()

End Class
