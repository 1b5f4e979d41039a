''' <summary>
''' What the statistics screens' chart popups share: the selected clinics, each labelled by its alternate ID and
''' name, and whether the popup shows.
''' </summary>
Public MustInherit Class StatisticsChartsPopup
    Inherits ViewModelBase

    Private ReadOnly m_ClinicIDs As List(Of Integer)
    Private ReadOnly m_ClinicAlternateIDs As Dictionary(Of Integer, String)
    Private ReadOnly m_ClinicNames As Dictionary(Of Integer, String)
    Private m_ShowPopup As Boolean

    Protected Sub New(ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New()
        m_ClinicIDs = ClinicIDs
        m_ClinicAlternateIDs = ClinicAlternateIDs
        m_ClinicNames = ClinicNames
    End Sub

    ''' <summary>The clinics the charts cover.</summary>
    Public ReadOnly Property ClinicIDs As List(Of Integer)
        Get
            Return m_ClinicIDs
        End Get
    End Property

    ''' <summary>The alternate ID of each clinic, by clinic ID.</summary>
    Public ReadOnly Property ClinicAlternateIDs As Dictionary(Of Integer, String)
        Get
            Return m_ClinicAlternateIDs
        End Get
    End Property

    ''' <summary>The name of each clinic, by clinic ID.</summary>
    Public ReadOnly Property ClinicNames As Dictionary(Of Integer, String)
        Get
            Return m_ClinicNames
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
