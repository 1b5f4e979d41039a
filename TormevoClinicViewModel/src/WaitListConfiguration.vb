''' <summary>
''' The settings of a wait list or call list criteria.
''' </summary>
Public Class WaitListConfiguration
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private ReadOnly m_WaitListCriteriaSettingID As Integer?
    Private ReadOnly m_WaitListCriteria As Model.WaitListCriteria

    ''' <summary>Raised once the configuration is saved, so the opening screen reloads its criteria.</summary>
    Public Event OnWaitListConfigurationChanged()

    ''' <summary>A new configuration.</summary>
    Public Sub New()
    End Sub

    ''' <summary>The configuration of an existing criteria setting.</summary>
    Public Sub New(ByVal WaitListCriteriaSettingID As Integer, ByVal WaitListCriteria As Model.WaitListCriteria)
        m_WaitListCriteriaSettingID = WaitListCriteriaSettingID
        m_WaitListCriteria = WaitListCriteria
    End Sub

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
