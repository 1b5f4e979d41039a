Partial Public Class GrowthChartVM

    ''' <summary>True when measurements are shown in metric units; otherwise heights and weights are converted to inches and pounds.</summary>
    Public Property Metric As Boolean
        Get
            Return m_Metric
        End Get
        Set(value As Boolean)
            m_Metric = value
            RaisePropertyChanged("Metric")
        End Set
    End Property
    Private m_Metric As Boolean

    ''' <summary>The chart the view draws: its titles, axes, the participant's points, the reference series and the grid rows.</summary>
    Public Property SelectedContacts As SelectedContacts
        Get
            Return m_SelectedContacts
        End Get
        Set(value As SelectedContacts)
            m_SelectedContacts = value
            RaisePropertyChanged("SelectedContacts")
        End Set
    End Property
    Private m_SelectedContacts As SelectedContacts

    ''' <summary>The pregnancy's estimated delivery dates offered on the woman's chart.</summary>
    Public Property EDDList As EDDList
        Get
            Return m_EDDList
        End Get
        Set(value As EDDList)
            m_EDDList = value
            RaisePropertyChanged("EDDList")
        End Set
    End Property
    Private m_EDDList As EDDList

    ''' <summary>The child whose contacts the child charts and grid show.</summary>
    Public Property Child As Model.Child
        Get
            Return m_Child
        End Get
        Set(value As Model.Child)
            m_Child = value
            RaisePropertyChanged("Child")
        End Set
    End Property
    Private m_Child As Model.Child

    ''' <summary>Shows the chart-type picker (child charts only).</summary>
    Public Property ChartTypeVisibility As Visibility
        Get
            Return m_ChartTypeVisibility
        End Get
        Set(value As Visibility)
            m_ChartTypeVisibility = value
            RaisePropertyChanged("ChartTypeVisibility")
        End Set
    End Property
    Private m_ChartTypeVisibility As Visibility

    ''' <summary>Shows the chart when there are contacts to plot.</summary>
    Public Property ChartVisibility As Visibility
        Get
            Return m_ChartVisibility
        End Get
        Set(value As Visibility)
            m_ChartVisibility = value
            RaisePropertyChanged("ChartVisibility")
        End Set
    End Property
    Private m_ChartVisibility As Visibility

    ''' <summary>Shows the no-chart panel in place of the chart.</summary>
    Public Property NoChartVisibility As Visibility
        Get
            Return m_NoChartVisibility
        End Get
        Set(value As Visibility)
            m_NoChartVisibility = value
            RaisePropertyChanged("NoChartVisibility")
        End Set
    End Property
    Private m_NoChartVisibility As Visibility

    ''' <summary>Shows the EDD picker (woman charts only).</summary>
    Public Property EDDVisibility As Visibility
        Get
            Return m_EDDVisibility
        End Get
        Set(value As Visibility)
            m_EDDVisibility = value
            RaisePropertyChanged("EDDVisibility")
        End Set
    End Property
    Private m_EDDVisibility As Visibility

    ''' <summary>Shows the woman's contact grid.</summary>
    Public Property WomanGridVisibility As Visibility
        Get
            Return m_WomanGridVisibility
        End Get
        Set(value As Visibility)
            m_WomanGridVisibility = value
            RaisePropertyChanged("WomanGridVisibility")
        End Set
    End Property
    Private m_WomanGridVisibility As Visibility

    ''' <summary>Shows the child's contact grid.</summary>
    Public Property ChildGridVisibility As Visibility
        Get
            Return m_ChildGridVisibility
        End Get
        Set(value As Visibility)
            m_ChildGridVisibility = value
            RaisePropertyChanged("ChildGridVisibility")
        End Set
    End Property
    Private m_ChildGridVisibility As Visibility

End Class
