''' <summary>
''' The signed-in user's display settings for this session: measurements in metric units
''' (IsMetricShared, read by every screen through ViewModelBase.IsMeasurementStandard) and whether
''' tool tips show when a control gets the keyboard focus (set from the menu).
''' </summary>
Public Class UserSettings
    Inherits NotifyPropertyChangedBase

    Private Shared ReadOnly m_Instance As New UserSettings

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As UserSettings
        Get
            Return m_Instance
        End Get
    End Property

    ''' <summary>True when measurements are shown and entered in metric units.</summary>
    Public Shared Property IsMetricShared As Boolean
        Get
            Return m_Instance.IsMetric
        End Get
        Set(value As Boolean)
            m_Instance.IsMetric = value
        End Set
    End Property

    Private m_IsMetric As Boolean

    Public Property IsMetric As Boolean
        Get
            Return m_IsMetric
        End Get
        Set(value As Boolean)
            m_IsMetric = value
            RaisePropertyChanged("IsMetric")
        End Set
    End Property

    Private m_DisplayToolTipOnKeyboardFocus As Boolean

    Public Property DisplayToolTipOnKeyboardFocus As Boolean
        Get
            Return m_DisplayToolTipOnKeyboardFocus
        End Get
        Set(value As Boolean)
            m_DisplayToolTipOnKeyboardFocus = value
            RaisePropertyChanged("DisplayToolTipOnKeyboardFocus")
        End Set
    End Property

End Class
