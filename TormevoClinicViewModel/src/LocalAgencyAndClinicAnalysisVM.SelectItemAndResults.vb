' Selectable list items and per-location chart results for the local agency and clinic analysis
' view. Setting IsSelected on an item whose context is "LocalAgency" publishes
' SelectItemSelectionChanged through the shared event aggregator with a Nothing payload.
' Subscribers must read the current selections themselves, and items in any other context change
' without notice.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events

Imports Tormevo.Common.Reporting
Imports System.Windows.Media
Imports Tormevo.Framework

Imports Tormevo.ProxyService


Public Class SelectItemSelectionChanged
    Inherits CompositePresentationEvent(Of Object)
End Class

Public Class SelectItem
    Private m_ID As Integer
    Private m_Name As String
    Private m_IsSelected As Boolean

    Private m_Context As String

    ''' <summary>
    ''' Leaves Context as Nothing, so an item built this way never publishes a selection event.
    ''' </summary>
    Sub New()
    End Sub

    Sub New(ByVal ID As Integer, ByVal Name As String, ByVal Context As String)
        m_ID = ID
        m_Name = Name
        m_IsSelected = False
        m_Context = Context
    End Sub

    Public ReadOnly Property ID() As Integer
        Get
            Return m_ID
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsSelected = value

            If m_Context = "LocalAgency" Then
                ' Publishes on every assignment, including setting False or repeating the current
                ' value.
                EventAggregatorservice.EventService.GetEvent(Of SelectItemSelectionChanged).Publish(Nothing)
            End If

        End Set
    End Property

    Public ReadOnly Property Context() As String
        Get
            Return m_Context
        End Get
    End Property
End Class

''' <summary>
''' Pairs one location's chart data with a display color. ResultSet starts as Nothing until
''' assigned.
''' </summary>
Public Class ReportResults
    Private m_ResultSet As List(Of ChartData)
    Public Property ResultSet() As List(Of ChartData)
        Get
            Return m_ResultSet
        End Get
        Set(ByVal value As List(Of ChartData))
            m_ResultSet = value
        End Set
    End Property
    Private m_Location As String
    Public Property Location() As String
        Get
            Return m_Location
        End Get
        Set(ByVal value As String)
            m_Location = value
        End Set
    End Property

    Private m_Color As Windows.Media.Color
    Public Property Color As Windows.Media.Color
        Get
            Return m_Color
        End Get
        Set(value As Windows.Media.Color)
            m_Color = value
        End Set
    End Property
End Class

Partial Public Class LocalAgencyAndClinicAnalysisVM
    Inherits ViewModelBase

End Class
