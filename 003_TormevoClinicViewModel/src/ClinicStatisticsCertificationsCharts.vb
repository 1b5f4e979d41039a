''' <summary>
''' Popup of the clinic statistics screen with the certifications charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsCertificationsCharts
    Inherits ViewModelBase

    Private m_ClinicID As Integer
    Private m_ClinicIDs As List(Of Integer)
    Private m_ClinicAlternateIDs As Dictionary(Of Integer, String)
    Private m_ClinicNames As Dictionary(Of Integer, String)

    ''' <summary>
    ''' The charts of the clinic over the selected clinics, each clinic labelled by its alternate ID
    ''' and name.
    ''' </summary>
    Public Sub New(ByVal ClinicID As Integer, ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New()
        m_ClinicID = ClinicID
        m_ClinicIDs = ClinicIDs
        m_ClinicAlternateIDs = ClinicAlternateIDs
        m_ClinicNames = ClinicNames
    End Sub

    Public ReadOnly Property ClinicID As Integer
        Get
            Return m_ClinicID
        End Get
    End Property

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

    Private m_ShowPopup As Boolean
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
