Partial Public Class GrowthChartVM

    ''' <summary>The growth charts offered for the participant's age and category.</summary>
    Public Property AvailableCharts As List(Of Lookup.GrowthChartType)
        Get
            Return m_AvailableCharts
        End Get
        Set(value As List(Of Lookup.GrowthChartType))
            m_AvailableCharts = value
            RaisePropertyChanged("AvailableCharts")
        End Set
    End Property
    Private m_AvailableCharts As List(Of Lookup.GrowthChartType)

    ''' <summary>The chart shown; its titles, axes and type code drive SetChart.</summary>
    Public Property SelectedChart As Lookup.GrowthChartType
        Get
            Return m_SelectedChart
        End Get
        Set(value As Lookup.GrowthChartType)
            m_SelectedChart = value
            RaisePropertyChanged("SelectedChart")
        End Set
    End Property
    Private m_SelectedChart As Lookup.GrowthChartType

End Class
