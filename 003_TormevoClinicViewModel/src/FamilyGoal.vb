''' <summary>
''' One care plan goal offered for the family as a whole, with whether it is chosen.
''' </summary>
Public Class FamilyGoal
    Inherits ViewModelBase

    Private m_IsSelected As Boolean
    Private m_IsEnabled As Boolean

    Public Property CarePlanGoal As Model.CarePlanGoal

    ''' <summary>The care plan goal's ID, matched against the goals already assigned.</summary>
    Public ReadOnly Property ID As Integer
        Get
            Return CarePlanGoal.ID
        End Get
    End Property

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
