''' <summary>
''' One cell of the individual goals grid: a care plan goal for one family member, ticked when the
''' goal is to be assigned to that individual.
''' </summary>
Public Class GoalItem
    Inherits ViewModelBase

    Private m_IsSelected As Boolean
    Private m_IsEnabled As Boolean

    Public Property Goal As CarePlanGoalVM
    Public Property Individual As Model.Individual

    ''' <summary>Ticking or unticking marks the item (and so the goals screen) dirty.</summary>
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            If m_IsSelected = value Then Exit Property
            m_IsSelected = value
            PageIsDirty = True
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>False where the goal does not apply to the individual (another WIC category).</summary>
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
