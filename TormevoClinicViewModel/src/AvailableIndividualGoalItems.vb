''' <summary>
''' The care plan goals that can be assigned to each individual of a family, and those assigned.
''' </summary>
Public Class AvailableIndividualGoalItems
    Inherits ViewModelBase

    Private ReadOnly m_Individuals As List(Of Model.Individual)
    Private ReadOnly m_AvailableGoals As ObservableCollection(Of CarePlanGoalVM)
    Private ReadOnly m_GoalItems As List(Of GoalItem)

    ''' <summary>GoalItems holds one cell per goal and individual of the grid; the goals screen builds it.</summary>
    Public Sub New(Individuals As List(Of Model.Individual), AvailableGoals As ObservableCollection(Of CarePlanGoalVM), GoalItems As List(Of GoalItem), MaintainGoals As MaintainGoalsVM)
        m_Individuals = Individuals
        m_AvailableGoals = AvailableGoals
        m_GoalItems = GoalItems
    End Sub

    Public ReadOnly Property Individuals As List(Of Model.Individual)
        Get
            Return m_Individuals
        End Get
    End Property

    Public ReadOnly Property AvailableGoals As ObservableCollection(Of CarePlanGoalVM)
        Get
            Return m_AvailableGoals
        End Get
    End Property

    Public ReadOnly Property GoalItems As List(Of GoalItem)
        Get
            Return m_GoalItems
        End Get
    End Property

End Class
