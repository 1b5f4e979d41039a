' Models one node in a two-level tree of campaign statistics. Each node holds before and after
' counts, a change percentage and a cost per family kept as text, a family count, and optional
' clinic and local agency IDs. Nodes link upward through Parent and downward through Children, and
' a node's Level is worked out from whether it has a parent.
Imports System.Collections.ObjectModel

Imports Tormevo.Model
Imports Tormevo.Core.Messages

Public Class OutreachCampaignStatisticTreeNodes
    Inherits ViewModelBase

    Public Sub New(ByVal SelectedCampaign As Tormevo.Model.OutreachCampaign)
        m_SelectedCampaign = SelectedCampaign
    End Sub

    Private m_ID As Integer
    Private m_Name As String
    Private m_Parent As OutreachCampaignStatisticTreeNodes
    ''' <summary>
    ''' Starts as an empty collection, so callers can add children without creating one first.
    ''' </summary>
    Private m_Children As New ObservableCollection(Of OutreachCampaignStatisticTreeNodes)
    Private m_SelectedCampaign As OutreachCampaign
    Private m_Level As Integer
    Private m_IsSelected As Boolean
    Private m_PartNumberBeforeCampaign As Integer
    Private m_PartNumberAfterCampaign As Integer
    Private m_PercentageOfChange As String
    Private m_CostPerFamily As String
    Private m_NumberOfFamilies As Integer
    Private m_ClinicID As Nullable(Of Integer)
    Private m_LocalAgencyID As Nullable(Of Integer)

    ''' <summary>
    ''' The getter derives depth from Parent only: no parent gives 1 and any parent gives 2, so a
    ''' grandchild also reports 2.
    ''' </summary>
    Public Property Level As Integer
        Get
            If Me.Parent Is Nothing Then
                Return 1
            Else
                Return 2
            End If
        End Get
        Set(ByVal Value As Integer)
            m_Level = Value
        End Set
    End Property

    ''' <summary>
    ''' The count properties, the IDs, Name and Parent raise no PropertyChanged, so their values
    ''' must be set before the node is bound. Only the percentage, cost, family count and Children
    ''' setters notify.
    ''' </summary>
    Public Property PartNumberBeforeCampaign As Integer
        Get
            Return m_PartNumberBeforeCampaign
        End Get
        Set(ByVal value As Integer)
            m_PartNumberBeforeCampaign = value
        End Set
    End Property

    Public Property PartNumberAfterCampaign As Integer
        Get
            Return m_PartNumberAfterCampaign
        End Get
        Set(ByVal value As Integer)
            m_PartNumberAfterCampaign = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a string, so any rounding or percent sign is applied by whoever fills it in.
    ''' </summary>
    Public Property PercentageOfChange As String

        Get
            Return m_PercentageOfChange
        End Get

        Set(ByVal value As String)
            m_PercentageOfChange = value
            RaisePropertyChanged("PercentageOfChange")
        End Set

    End Property

    Public Property CostPerFamily As String

        Get
            Return m_CostPerFamily
        End Get

        Set(ByVal value As String)
            m_CostPerFamily = value
            RaisePropertyChanged("CostPerFamily")
        End Set

    End Property

    Public Property NumberOfFamilies As Integer

        Get
            Return m_NumberOfFamilies
        End Get

        Set(ByVal value As Integer)
            m_NumberOfFamilies = value
            RaisePropertyChanged("NumberOfFamilies")
        End Set

    End Property
    Public Property ClinicID As Nullable(Of Integer)
        Get
            Return m_ClinicID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_ClinicID = value
        End Set
    End Property

    Public Property LocalAgencyID As Nullable(Of Integer)
        Get
            Return m_LocalAgencyID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_LocalAgencyID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property Parent() As OutreachCampaignStatisticTreeNodes
        Get
            Return m_Parent
        End Get
        Set(ByVal value As OutreachCampaignStatisticTreeNodes)
            m_Parent = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the whole collection raises PropertyChanged, while adding to the existing one
    ''' relies on ObservableCollection's own notifications; neither path sets the new children's
    ''' Parent.
    ''' </summary>
    Public Property Children As ObservableCollection(Of OutreachCampaignStatisticTreeNodes)
        Get
            Return m_Children
        End Get
        Set(ByVal value As ObservableCollection(Of OutreachCampaignStatisticTreeNodes))
            m_Children = value
            RaisePropertyChanged("Children")
        End Set
    End Property

End Class
