''' <summary>
''' One family member's row on the goals screen, for assigning a free-form goal to that individual.
''' </summary>
Public Class FreeFormIndividualGoal
    Inherits ViewModelBase

    Private m_Individual As Model.Individual
    Private m_IsSelected As Boolean
    Private m_IsEnabled As Boolean

    Public Property Individual As Model.Individual
        Get
            Return m_Individual
        End Get
        Set(value As Model.Individual)
            m_Individual = value
            RaisePropertyChanged("Individual")
        End Set
    End Property

    ''' <summary>Whether the free-form goal is to be assigned to this individual.</summary>
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    Public Property IsEnabled As Boolean
        Get
            Return m_IsEnabled
        End Get
        Set(value As Boolean)
            m_IsEnabled = value
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property
End Class
