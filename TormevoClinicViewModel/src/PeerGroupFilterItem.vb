' Turns a peer group into a selectable filter entry with ID, name and Selected flag, each setter
' raising PropertyChanged. Assigning Selected also raises PeerGroupSelectionChanged. The
' two-argument constructor lets an owner wire its handler at creation, while the one-argument form
' leaves subscription to the caller.
Option Explicit On
Option Strict On

Imports Tormevo.Model

Imports System.Windows

Public Class PeerGroupFilterItem
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    Public Sub New( _
        ByVal PeerGroup As PeerGroup, _
        ByVal OnSelectionChangedHandler As PeerGroupSelectionChangedEventHandler _
    )
        m_ID = PeerGroup.ID
        m_Name = PeerGroup.Name

        ' Subscribed only here; Selected is still False and the event has not fired yet.
        AddHandler PeerGroupSelectionChanged, OnSelectionChangedHandler

    End Sub

    Public Sub New( _
        ByVal PeerGroup As PeerGroup _
    )
        m_ID = PeerGroup.ID
        m_Name = PeerGroup.Name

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

            ' Follows the PropertyChanged call, so handlers see the updated flag; fires even when
            ' the value is unchanged.
            RaiseEvent PeerGroupSelectionChanged()
        End Set
    End Property

    Private m_ID As Integer
    Private m_Name As String
    Private m_Selected As Boolean

    Public Event PeerGroupSelectionChanged()

End Class
