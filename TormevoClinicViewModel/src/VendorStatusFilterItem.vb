' Represents a vendor authorization status from the lookup model as a selectable filter entry. ID,
' Name and Selected each raise PropertyChanged when set, and assigning Selected then raises
' VendorStatusSelectionChanged for whichever owner has subscribed.
Option Explicit On
Option Strict On

Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Imports System.Windows

Public Class VendorStatusFilterItem
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies the status's ID and Name once; a Nothing status throws on the first member read.
    ''' </summary>
    Public Sub New( _
        ByVal Status As VendorAuthorizationStatus _
    )
        m_ID = Status.ID
        m_Name = Status.Name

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

            ' Raised after PropertyChanged, so handlers read the new value; every assignment
            ' triggers it, even an unchanged one.
            RaiseEvent VendorStatusSelectionChanged()
        End Set
    End Property

    Private m_ID As Integer
    Private m_Name As String
    Private m_Selected As Boolean

    Public Event VendorStatusSelectionChanged()

End Class
