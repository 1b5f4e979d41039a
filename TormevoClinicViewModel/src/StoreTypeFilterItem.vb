' Selectable store type filter entry with no model-based constructor: callers fill ID and Name
' through the setters, each raising PropertyChanged. Setting Selected also raises
' StoreTypeSelectionChanged.
Option Explicit On
Option Strict On

Imports Tormevo.Model

Imports System.Windows


Public Class StoreTypeFilterItem
    Inherits ViewModelBase

    ''' <summary>
    ''' Leaves ID at 0, Name as Nothing and Selected False until the setters are used.
    ''' </summary>
    Public Sub New()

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

            ' Fires after the notification on every assignment, whether or not the flag changed.
            RaiseEvent StoreTypeSelectionChanged()
        End Set
    End Property

    Private m_ID As Integer
    Private m_Name As String
    Private m_Selected As Boolean

    Public Event StoreTypeSelectionChanged()

End Class
