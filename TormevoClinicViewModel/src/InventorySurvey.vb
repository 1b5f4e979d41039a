''' <summary>
''' Wraps a model inventory survey for data binding. ID, OpenedDate, CompletedDate, PerformedBy,
''' SurveyAssessment and SurveyStatus read from or write to the wrapped model. OpenDate and OpenTime
''' are held only in this object. The lookup and person properties build a new wrapper around the
''' model value on every read.
''' </summary>
Public Class InventorySurvey : Inherits ViewModelBase

    Private m_InventorySurvey As Tormevo.Model.InventorySurvey

#Region "Constructor"
    Public Sub New(ModelInventorySurvey As Tormevo.Model.InventorySurvey)
        m_InventorySurvey = ModelInventorySurvey
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Starts at Model.TormevoDate.Today when the object is built and is separate from the model's
    ''' OpenedDate.
    ''' </summary>
    Private m_OpenDate As Date = Model.TormevoDate.Today
    Public Property OpenDate() As Date
        Get
            Return m_OpenDate
        End Get
        Set(ByVal value As Date)
            m_OpenDate = value
        End Set
    End Property

    Private m_OpenTime As TimeSpan
    Public Property OpenTime() As TimeSpan
        Get
            Return m_OpenTime
        End Get
        Set(ByVal value As TimeSpan)
            m_OpenTime = value
        End Set
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_InventorySurvey.ID
        End Get
    End Property

    Public Property OpenedDate As Date
        Get
            Return m_InventorySurvey.OpenedDate
        End Get
        Set(value As Date)
            m_InventorySurvey.OpenedDate = value
        End Set
    End Property

    Public Property CompletedDate As Date?
        Get
            Return m_InventorySurvey.CompletedDate
        End Get
        Set(value As Date?)
            m_InventorySurvey.CompletedDate = value
        End Set
    End Property

    Public ReadOnly Property PerformedBy As Person
        Get
            ' Needs CompletedByAppUserID to hold a value, because .Value throws on an empty
            ' nullable, so read this only for a completed survey.
            Return New Person(Model.AppUser.GetUser(m_InventorySurvey.CompletedByAppUserID.Value))
        End Get
    End Property

    Public Property SurveyAssessment As Tormevo.Clinic.ViewModel.Lookup.InventorySurveyAssessment
        Get
            ' A new wrapper is made on each read, so two reads return different instances over the
            ' same model value.
            Return New Lookup.InventorySurveyAssessment(m_InventorySurvey.InventorySurveyAssessment)
        End Get
        Set(value As Lookup.InventorySurveyAssessment)
            m_InventorySurvey.InventorySurveyAssessment = value.InventorySurveyAssessmentModel
            ' Raised after the model is updated, so listeners that re-read the property see the
            ' new assessment.
            Me.RaisePropertyChanged("SurveyAssessment")
        End Set
    End Property

    Public Property SurveyStatus As Tormevo.Clinic.ViewModel.Lookup.InventorySurveyStatus
        Get
            Return New Lookup.InventorySurveyStatus(m_InventorySurvey.SurveyStatus)
        End Get
        Set(value As Lookup.InventorySurveyStatus)
            m_InventorySurvey.SurveyStatus = value.InventorySurveyStatusModel
            Me.RaisePropertyChanged("SurveyStatus")
        End Set
    End Property

#End Region

End Class
