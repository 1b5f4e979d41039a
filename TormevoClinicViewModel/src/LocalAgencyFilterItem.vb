' Holds a local agency as a selectable filter entry whose ID, Name and Selected setters each
' notify bindings through RaisePropertyChanged. Setting Selected additionally raises
' LocalAgencySelectionChanged, which callers must subscribe to themselves.
Option Explicit On
Option Strict On

Imports Tormevo.Model

Imports System.ComponentModel
Imports System.Windows

Public Class LocalAgencyFilterItem
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A Nothing agency throws when its ID is read.
    ''' </summary>
    Public Sub New( _
        ByVal LocalAgency As LocalAgency _
    )
        m_ID = LocalAgency.ID
        ' Takes DisplayName rather than Name, so the filter shows the agency's display text.
        m_Name = LocalAgency.DisplayName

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

            ' Raised after the property notification, and on every assignment, including an
            ' unchanged one.
            RaiseEvent LocalAgencySelectionChanged()
        End Set
    End Property

    Private m_ID As Integer
    Private m_Name As String
    Private m_Selected As Boolean

    Public Event LocalAgencySelectionChanged()

End Class
