''' <summary>
''' Holds the scheduled start and end dates of one clinic monitoring record so that a view can bind
''' to them. The ID constructor looks the record up once and copies its nullable dates into plain
''' Date properties, which raise change notifications through ViewModelBase. The parameterless
''' constructor skips the lookup, leaving an empty ClinicMonitoring and both dates at Date.MinValue.
''' Date edits stay on this object and are not written back to ClinicMonitoring here.
''' </summary>
Public Class LocalAgencyMonitoringSchedule
    Inherits ViewModelBase

    ''' <summary>
    ''' Starts as a new empty record, which Initialize overwrites, with Nothing if the lookup finds
    ''' no row.
    ''' </summary>
    Private m_ClinicMonitoring As New Tormevo.Model.ClinicMonitoring
    Public Property ClinicMonitoring As Tormevo.Model.ClinicMonitoring
        Get
            Return Me.m_ClinicMonitoring
        End Get
        Set(ByVal value As Tormevo.Model.ClinicMonitoring)
            Me.m_ClinicMonitoring = value
            RaisePropertyChanged("ClinicMonitoring")
        End Set
    End Property

    Private m_SelectedScheduledEndTime As String

    Private m_SelectedScheduledStartTime As String

    Private m_ScheduledEndDate As Date
    Public Property ScheduledEndDate As Date
        Get
            Return Me.m_ScheduledEndDate
        End Get
        Set(ByVal value As Date)
            Me.m_ScheduledEndDate = value
            RaisePropertyChanged("ScheduledEndDate")
        End Set
    End Property

    Private m_ScheduledStartDate As Date
    Public Property ScheduledStartDate As Date
        Get
            Return Me.m_ScheduledStartDate
        End Get
        Set(ByVal value As Date)
            Me.m_ScheduledStartDate = value
            RaisePropertyChanged("ScheduledStartDate")
        End Set
    End Property


    ''' <summary>
    ''' The ID is passed unchanged to GetClinicMonitoringByClinicID.
    ''' </summary>
    Public Sub New(ByVal _ClinicMonitoringID As Integer)
        Initialize(_ClinicMonitoringID)
    End Sub

    Public Sub New()

    End Sub


    Private Sub Initialize(ByVal _ClinicMonitoringID As Integer)

        ' SingleOrDefault gives Nothing for an empty result and throws if more than one row comes
        ' back. The field is assigned directly, so no ClinicMonitoring change is raised.
        Me.m_ClinicMonitoring = (From _l In Tormevo.Model.LocalAgencyMonitoring.GetClinicMonitoringByClinicID(_ClinicMonitoringID)
                                 Select _l).SingleOrDefault

        If Me.m_ClinicMonitoring IsNot Nothing Then

            ' A scheduled date that the found record does not carry falls back to Date.MinValue.
            Me.ScheduledStartDate = m_ClinicMonitoring.ScheduledStartDate.GetValueOrDefault()

            Me.ScheduledEndDate = m_ClinicMonitoring.ScheduledEndDate.GetValueOrDefault()
            ' Each setter above has already raised its own name, so listeners receive each notice
            ' twice.
            Me.RaisePropertyChanged("ScheduledStartDate", "ScheduledEndDate")

        Else

            ' These are the same values as the fallback above, so a view can treat Date.MinValue
            ' as no date, whether the whole record or only its dates are missing.
            Me.ScheduledStartDate = Date.MinValue
            Me.ScheduledEndDate = Date.MinValue
            Me.RaisePropertyChanged("ScheduledStartDate", "ScheduledEndDate")
        End If

    End Sub

End Class
