Imports Tormevo.Model

Public Class ForecastModelHelper
    Inherits ViewModelBase

    ''' <summary>
    ''' The wrapped model that every model-backed property reads from or writes to; only the
    ''' constructor assigns it.
    ''' </summary>
    Private m_ForecastModel As ForecastModel

    Public Event Model798Changed()

    ''' <summary>
    ''' Stores the given model as is; a Nothing argument is not checked here and would surface as a
    ''' NullReferenceException once a model-backed property is read.
    ''' </summary>
    Public Sub New(ForecastModel As ForecastModel)
        m_ForecastModel = ForecastModel
    End Sub

    Private m_Enable789ModelCheck As Boolean
    Public Property Enable789ModelCheck As Boolean
        Get
            Return m_Enable789ModelCheck
        End Get
        Set(value As Boolean)
            m_Enable789ModelCheck = value
            RaisePropertyChanged("Enable789ModelCheck")
        End Set
    End Property

    ''' <summary>
    ''' The setter writes through to the model, raises Model798Changed before the property
    ''' notification, and sets PageIsDirty on every assignment, even when the value is unchanged.
    ''' </summary>
    Public Property Is798Model As Boolean
        Get
            Return m_ForecastModel.Is798Model
        End Get
        Set(value As Boolean)
            m_ForecastModel.Is798Model = value
            RaiseEvent Model798Changed()
            RaisePropertyChanged("Is798Model")
            PageIsDirty = True
        End Set
    End Property

    Private m_IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            ' Unlike the other settable properties, this one raises no change notification and
            ' leaves PageIsDirty untouched.
            m_IsSelected = value
        End Set
    End Property

    Public ReadOnly Property ForecastModel As ForecastModel
        Get
            Return m_ForecastModel
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_ForecastModel.Name
        End Get
    End Property

    Public ReadOnly Property LastModifiedDate As Date
        Get
           ' Reads the value through the ModelBase type rather than through ForecastModel.
           Return DirectCast(m_ForecastModel, ModelBase).LastModifiedDate
        End Get
    End Property

    Public ReadOnly Property User As String
        Get
           Return DirectCast(m_ForecastModel, ModelBase).LastModifiedBy
        End Get
    End Property
End Class
