''' <summary>
''' A goal row on the goals screen that can be ticked; ticking or unticking marks the row (and so
''' the goals screen) dirty.
''' </summary>
Public MustInherit Class SelectableGoal
    Inherits ViewModelBase

    Private m_IsSelected As Boolean
    Private m_IsEnabled As Boolean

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

    ''' <summary>False where the goal does not apply (e.g. another WIC category).</summary>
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
