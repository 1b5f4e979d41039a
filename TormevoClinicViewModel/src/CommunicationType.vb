''' <summary>
''' Wraps a Tormevo.Model.CommunicationType for the view layer and forwards ID, AppointmentTypeId,
''' ClinicID and Name reads and writes straight to the model instance it holds. Each constructor
''' either builds a fresh model or adopts the one passed in. CommunicationTypeModel exposes that
''' instance or swaps it, so later property access goes to whichever model was set last.
''' </summary>
Public Class CommunicationType
    Inherits ViewModelBase

    Dim m_CommunicationType As Tormevo.Model.CommunicationType

    Dim _aNT As Clinic.ViewModel.CommunicationType
    Public Sub New(ANT As CommunicationType)
        m_CommunicationType = New Tormevo.Model.CommunicationType
        _aNT = ANT
    End Sub

    Public Property CommunicationTypeModel As Tormevo.Model.CommunicationType
        Get
            Return m_CommunicationType
        End Get
        Set(value As Tormevo.Model.CommunicationType)
            m_CommunicationType = value
        End Set
    End Property
    Public Property ID As Integer
        Get
            Return m_CommunicationType.ID
        End Get
        Set(value As Integer)
            m_CommunicationType.ID = value
        End Set
    End Property
    Public Property AppointmentTypeId As Integer?
        Get
            Return m_CommunicationType.AppointmentTypeID
        End Get
        Set(value As Integer?)
            m_CommunicationType.AppointmentTypeID = value
        End Set
    End Property
    Public Property ClinicID As Integer
        Get
            ' Reads through GetValueOrDefault, so a model with no ClinicID makes this getter
            ' return 0.
            Return m_CommunicationType.ClinicID.GetValueOrDefault()
        End Get
        Set(value As Integer)
            ' The setter always assigns a non-null Integer, so after any write the model's
            ' ClinicID has a value.
            m_CommunicationType.ClinicID = value
        End Set
    End Property
    Public Property Name As String
        Get
            Return m_CommunicationType.Name
        End Get
        Set(value As String)
            m_CommunicationType.Name = value
        End Set
    End Property


    Sub New()
        m_CommunicationType = New Tormevo.Model.CommunicationType
    End Sub

    ''' <summary>
    ''' Keeps the given model as the backing instance, so later property setters write into it
    ''' rather than into a new one.
    ''' </summary>
    Public Sub New(ByVal CommunicationType As Tormevo.Model.CommunicationType)
        m_CommunicationType = CommunicationType
    End Sub
End Class
