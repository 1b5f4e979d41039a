''' <summary>
''' Popup of the clinic statistics screen with the food charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsFoodCharts
    Inherits StatisticsChartsPopup

    Private ReadOnly m_ClinicID As Integer

    ''' <summary>
    ''' The charts of the clinic over the selected clinics, each clinic labelled by its alternate ID
    ''' and name.
    ''' </summary>
    Public Sub New(ByVal ClinicID As Integer, ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New(ClinicIDs, ClinicAlternateIDs, ClinicNames)
        m_ClinicID = ClinicID
    End Sub

    Public ReadOnly Property ClinicID As Integer
        Get
            Return m_ClinicID
        End Get
    End Property

    Protected Overrides Sub LoadStatistics()
        StartChart("Total Food Cost By Clinic", "Clinics", "Total Food Cost")
        AllClinicsFoodCost = Model.Clinic.GetLocalAgencyAllClinicsFoodCostByReportingPeriod(CurrentMonthToDate, ReportingFiscalYear, ReportingMonth, ShowForAllMonths, m_ClinicID)
        For Each foodCostItem In AllClinicsFoodCost
            AddClinicPoint(foodCostItem.ClinicID, Convert.ToDouble(foodCostItem.FoodCost.GetValueOrDefault()), "Total Food Cost")
        Next
        RaisePropertyChanged("AllClinicsFoodCost")
    End Sub

    ''' <summary>The food cost of each clinic of the clinic's local agency in the reporting period.</summary>
    Public Property AllClinicsFoodCost As List(Of Model.FoodCostReport) = New List(Of Model.FoodCostReport)
End Class
