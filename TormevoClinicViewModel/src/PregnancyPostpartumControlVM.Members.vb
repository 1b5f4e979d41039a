Partial Public Class PregnancyPostpartumControlVM

    ''' <summary>The pregnancy of the current application (ParticipantServicesNavigationManager.CurrentApplication): the page opened by name.</summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication)
    End Sub

    ''' <summary>
    ''' The pregnancy of the application's woman: the page edits a copy of it (PregnancyModel), with its outcomes, the
    ''' conditions and labor medications chosen and offered, and what her earlier pregnancies and measurements tell.
    ''' </summary>
    Public Sub New(ByVal Application As Model.Application)
        MessageBoxVM = New MessageBoxVM
        m_PregnancyModel = New Model.Pregnancy
        Initialize(Application)
    End Sub

    ''' <summary>
    ''' Number of infants or fetuses of this pregnancy; set from the infants' birth dates or the
    ''' number of pregnancy outcomes when the screen loads.
    ''' </summary>
    Public Property InfantFetusCount As Integer?
        Get
            Return m_InfantFetusCount
        End Get
        Set(value As Integer?)
            m_InfantFetusCount = value
            RaisePropertyChanged("InfantFetusCount")
        End Set
    End Property

    ''' <summary>
    ''' The woman's family, taken from the woman when the screen loads.
    ''' </summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property

End Class
