' Wraps a state agency model for the view layer, passing ID and name straight through to the
' wrapped object and exposing its local agencies as a read-only view. Equality and hashing both
' use the ID alone, so two wrappers over different model instances with the same ID compare equal
' and fall in the same hash bucket. None of the setters raise change notifications, so bound views
' do not refresh on their own when these values change.
Imports Tormevo.Model

''' <summary>
''' ViewModel for the data association between a State Agency and State or US Region
''' </summary>
Public Class StateAgencyVM

    Inherits ViewModelBase

    '****************************************************************************************************
    ' Members
    '****************************************************************************************************
    Private m_StateAgency As Model.StateAgency

    '****************************************************************************************************
    ' Properties
    '****************************************************************************************************
    Public Property StateAgency() As Model.StateAgency
        Get
            Return m_StateAgency
        End Get
        Set(ByVal value As Model.StateAgency)
            m_StateAgency = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes go to the wrapped model, so after the parameterless constructor this throws
    ''' until StateAgency has been assigned.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_StateAgency.ID
        End Get
        Set(ByVal value As Integer)
            m_StateAgency.ID = value
        End Set
    End Property

    Public Property StateAgencyName() As String
        Get
            Return m_StateAgency.StateAgencyName
        End Get
        Set(ByVal value As String)
            m_StateAgency.StateAgencyName = value
        End Set
    End Property

    Public ReadOnly Property LocalAgencies() As ObjectModel.ReadOnlyCollection(Of Model.LocalAgency)
        Get
            ' A new wrapper is built on each read; callers cannot add or remove items through it,
            ' yet it still shows later changes made to the model's own list.
            Return New ObjectModel.ReadOnlyCollection(Of Model.LocalAgency)(m_StateAgency.LocalAgencies)
        End Get
    End Property

    '****************************************************************************************************
    ' Methods
    '****************************************************************************************************
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse Not TypeOf (obj) Is StateAgencyVM Then
            Return False
        End If
        If Me.ID = DirectCast(obj, StateAgencyVM).ID Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Kept consistent with Equals: wrappers with equal IDs give equal hash codes.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.ID.GetHashCode
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal StateAgency As Model.StateAgency)
        m_StateAgency = StateAgency
    End Sub

End Class
