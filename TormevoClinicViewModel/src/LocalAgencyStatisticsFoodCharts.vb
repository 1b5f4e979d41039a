' Drives a popup chart comparing food cost across the clinics of a local agency. Picking a
' reporting period (key 1 month to date, 2 federal fiscal year, 3 state fiscal year) and then a
' month calls LoadHighLevelStatistics, which fills AllClinicsFoodCost with one report per clinic
' and derives the headline totals. ShowStatistics rebuilds Demo's series from that same list,
' either as total cost or as cost per participant, depending on ShowFoodCostPerParticipant. The
' constructor selects month to date before it creates Demo, so the first load computes totals
' without drawing. The chart is first drawn when ShowPopup is set to True.
Imports Tormevo.Service.Common
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Tormevo.Framework.Logging

Public Class LocalAgencyStatisticsFoodCharts
    Inherits ViewModelBase

    ''' <summary>
    ''' Shared by LoadHighLevelStatistics, which computes totals from it, and ShowStatistics, which
    ''' charts it. It is replaced on every load and may be Nothing if the model call returns
    ''' Nothing.
    ''' </summary>
    Public Property AllClinicsFoodCost As List(Of Model.FoodCostReport) = New List(Of Model.FoodCostReport)

#Region "Variables"

    'Popup Variables
    Private m_Demo As Demo
    Private m_ShowPopup As Boolean
    Private m_ShowFoodCostPerParticipant As Boolean
    ''' <summary>
    ''' Keyed by clinic ID, these supply the X-axis label for each bar. Every ClinicID in
    ''' AllClinicsFoodCost must be a key here and in m_ClinicNames, because ShowStatistics looks
    ''' them up with Item.
    ''' </summary>
    Private m_ClinicAlternateIDs As Dictionary(Of Integer, String)
    Private m_ClinicNames As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Only the count and the first element are read: an empty list blocks every load, and only the
    ''' first ID is sent to the model query.
    ''' </summary>
    Private m_ClinicIDs As List(Of Integer)
    Private m_LocalAgencyID As Integer

    'Month Specific Screen Variables
    Private m_CurrentMonthToDate As Boolean
    Private m_FiscalYears As ObservableCollection(Of FiscalYearHelperClass)
    Private m_SelectedFiscalYear As FiscalYearHelperClass
    Private m_SelectedReportingPeriod As KeyValuePair(Of Integer, String)?
    Private m_SelectedReportingMonth As KeyValuePair(Of Integer, String)?
    Private m_ShowForAllMonths As Boolean

#End Region

#Region "Properties"

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            ' Opening the popup forces the total-cost view. The assignment runs even when the
            ' value is already False, so every open redraws the chart. Closing leaves data and
            ' selections untouched.
            If value Then ShowFoodCostPerParticipant = False
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property Demo As Demo
        Get
            Return m_Demo
        End Get
        Set(value As Demo)
            m_Demo = value
            RaisePropertyChanged("Demo")
        End Set
    End Property
    Public Property ShowFoodCostPerParticipant As Boolean
        Get
            Return m_ShowFoodCostPerParticipant
        End Get
        Set(value As Boolean)
            m_ShowFoodCostPerParticipant = value
            ' The setter has no equality check, so any assignment redraws through ShowStatistics.
            ' ShowStatistics writes to Demo, so Demo must exist before this property is set.
            If m_ShowFoodCostPerParticipant = True Then
                ShowStatistics("FoodCostPerParticipant")
            Else
                ShowStatistics("TotalFoodCost")
            End If
            RaisePropertyChanged("ShowFoodCostPerParticipant")
        End Set
    End Property
    Public Property TotalFoodCost As Decimal?
        Get
            ' Rounds on read and writes the rounded value back into the field. Decimal rounding
            ' defaults to round-half-to-even: a stored 2.345 reads as 2.34 and stays 2.34.
            If m_TotalFoodCost.HasValue Then
                m_TotalFoodCost = Math.Round(m_TotalFoodCost.Value, 2)
            End If
            Return m_TotalFoodCost
        End Get
        Set(ByVal value As Decimal?)
            m_TotalFoodCost = value
            RaisePropertyChanged("TotalFoodCost")
        End Set
    End Property
    Public Property FoodCostPerParticipant As Decimal?
        Get
            If m_FoodCostPerParticipant.HasValue Then
                ' Same read-time rounding as TotalFoodCost. For example, 37.125 is returned and
                ' stored as 37.12.
                m_FoodCostPerParticipant = Math.Round(m_FoodCostPerParticipant.Value, 2)
            End If
            Return m_FoodCostPerParticipant
        End Get
        Set(ByVal value As Decimal?)
            m_FoodCostPerParticipant = value
            RaisePropertyChanged("FoodCostPerParticipant")
        End Set
    End Property
    Public Property FiscalYears As ObservableCollection(Of FiscalYearHelperClass)
        Get
            Return m_FiscalYears
        End Get
        Set(ByVal value As ObservableCollection(Of FiscalYearHelperClass))
            m_FiscalYears = value
            RaisePropertyChanged("FiscalYears")
        End Set
    End Property
    Public Property SelectedFiscalYear As FiscalYearHelperClass
        Get
            Return m_SelectedFiscalYear
        End Get
        Set(ByVal value As FiscalYearHelperClass)
            m_SelectedFiscalYear = value
            ' Changing the year clears the month. Assigning Nothing to the month triggers no load,
            ' so data refreshes only after a month is picked for the new year.
            SelectedReportingMonth = Nothing
            RaisePropertyChanged("SelectedFiscalYear")
        End Set
    End Property
    Public ReadOnly Property ReportingPeriodTypes As Dictionary(Of Integer, String)
        Get
            Return LocalAgencyStatistics.ReportingPeriodTypes
        End Get
    End Property
    Public ReadOnly Property ReportingMonths As Dictionary(Of Integer, String)
        Get
            Return LocalAgencyStatistics.ReportingMonths
        End Get
    End Property
    Public Property SelectedReportingPeriod As KeyValuePair(Of Integer, String)?
        Get
            Return m_SelectedReportingPeriod
        End Get
        Set(ByVal value As KeyValuePair(Of Integer, String)?)
            m_SelectedReportingPeriod = value

            If m_SelectedReportingPeriod IsNot Nothing Then
                ' CurrentMonthToDate is set before the load so the query receives True. Clearing
                ' the year and month makes the query get Nothing for the year and 0 for the month.
                If m_SelectedReportingPeriod.Value.Key = 1 Then 'Current Month To Date
                    CurrentMonthToDate = True
                    SelectedFiscalYear = Nothing
                    SelectedReportingMonth = Nothing
                    LoadHighLevelStatistics()
                ElseIf m_SelectedReportingPeriod.Value.Key = 2 Then
                    ' Keys 2 and 3 only swap the year list and clear the month; no load happens
                    ' until a month is chosen. If the shared year list is Nothing, FiscalYears
                    ' keeps its previous contents.
                    If ClinicStatistics.FederalFiscalYears IsNot Nothing Then
                        FiscalYears = New ObservableCollection(Of FiscalYearHelperClass)(ClinicStatistics.FederalFiscalYears)
                    End If
                    SelectedReportingMonth = Nothing
                    CurrentMonthToDate = False
                ElseIf m_SelectedReportingPeriod.Value.Key = 3 Then
                    If ClinicStatistics.StateFiscalYears IsNot Nothing Then
                        FiscalYears = New ObservableCollection(Of FiscalYearHelperClass)(ClinicStatistics.StateFiscalYears)
                    End If
                    SelectedReportingMonth = Nothing
                    CurrentMonthToDate = False
                End If
            End If

            RaisePropertyChanged("SelectedReportingPeriod")
        End Set
    End Property
    Public Property SelectedReportingMonth As KeyValuePair(Of Integer, String)?
        Get
            Return m_SelectedReportingMonth
        End Get
        Set(ByVal value As KeyValuePair(Of Integer, String)?)
            m_SelectedReportingMonth = value

            If m_SelectedReportingMonth IsNot Nothing Then
                ' Month key 13 selects the whole fiscal year; the flag is passed to the query as
                ' ShowForAllMonths.
                If m_SelectedReportingMonth.Value.Key = 13 Then
                    ShowForAllMonths = True
                Else
                    ShowForAllMonths = False
                End If

                ' A load needs both a month and a fiscal year; a month alone only updates the flag
                ' and notifies.
                If SelectedFiscalYear IsNot Nothing Then
                    LoadHighLevelStatistics()
                End If
            End If

            RaisePropertyChanged("SelectedReportingMonth")
        End Set
    End Property
    Public Property CurrentMonthToDate As Boolean
        Get
            Return m_CurrentMonthToDate
        End Get
        Set(ByVal value As Boolean)
            m_CurrentMonthToDate = value
            RaisePropertyChanged("CurrentMonthToDate")
        End Set
    End Property
    Public Property ShowForAllMonths As Boolean
        Get
            Return m_ShowForAllMonths
        End Get
        Set(ByVal value As Boolean)
            m_ShowForAllMonths = value
            RaisePropertyChanged("ShowForAllMonths")
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The LocalAgencyStatisticsFoodCharts constructor.
    ''' </summary>
    ''' <param name="ClinicIDs"></param>
    ''' <param name="LocalAgencyID"></param>
    Public Sub New(ByVal ClinicIDs As List(Of Integer), ByVal LocalAgencyID As Integer, ByVal ClinicAlternateIDs As Dictionary(Of Integer, String), ByVal ClinicNames As Dictionary(Of Integer, String))
        'Set up member variables
        m_ClinicIDs = ClinicIDs
        m_ClinicAlternateIDs = ClinicAlternateIDs
        m_ClinicNames = ClinicNames

        'Initialize popup variables
        SelectedReportingPeriod = New KeyValuePair(Of Integer, String)(1, ReportingPeriodTypes(1))
        Me.Demo = New Demo

    End Sub

#End Region

#Region "Commands"

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Load High Level statistics - Total Food Cost, Food Cost Per Participant
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadHighLevelStatistics()
        ' With no clinic IDs, nothing is queried, and the totals and chart keep their earlier
        ' values.
        If m_ClinicIDs.Count > 0 Then
            AllClinicsFoodCost = New List(Of Model.FoodCostReport)

            ' When no month is selected, as in month to date, month key 0 is sent.
            AllClinicsFoodCost = Model.Clinic.GetLocalAgencyAllClinicsFoodCostByReportingPeriod(CurrentMonthToDate,
                                                                                                If(SelectedFiscalYear IsNot Nothing, SelectedFiscalYear.FiscalyearVM, Nothing),
                                                                                                If(SelectedReportingMonth.HasValue, SelectedReportingMonth.Value.Key, 0),
                                                                                                ShowForAllMonths, m_ClinicIDs(0))

            ' An empty or Nothing result resets TotalFoodCost and FoodCostPerParticipant to 0.
            If AllClinicsFoodCost IsNot Nothing AndAlso AllClinicsFoodCost.Count > 0 Then
                ' Sum over nullable decimals skips Nothing entries, and yields 0 if every FoodCost
                ' is Nothing.
                TotalFoodCost = AllClinicsFoodCost.Select(Function(_Item) _Item.FoodCost).Sum
                Dim TotalParticipantCount As Integer = AllClinicsFoodCost.Select(Function(_Item) _Item.ParticipantCount).Sum

                ' This is a pooled ratio, not an average of the per-clinic ratios. For example,
                ' clinics with 1000 and 500 in cost and 30 and 10 participants give 1500 / 40 =
                ' 37.5, which reads as 37.50, not the 41.67 average of 33.33 and 50. A zero total
                ' gives 0, and a nonzero total with zero participants gives Nothing.
                FoodCostPerParticipant = If(m_TotalFoodCost <> 0, If(TotalParticipantCount = 0, Nothing, m_TotalFoodCost / TotalParticipantCount), 0)
            Else
                TotalFoodCost = 0
                FoodCostPerParticipant = 0
            End If

            ' Demo is Nothing during construction, so the constructor's load skips drawing. Later
            ' loads redraw whichever chart type is active.
            If Demo IsNot Nothing Then
                ShowStatistics(If(m_ShowFoodCostPerParticipant, "FoodCostPerParticipant", "TotalFoodCost"))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Close the popup without doing anything.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnCancel(ByVal e As Object)
        ' Only hides the popup; the selections and loaded data stay for the next open.
        ShowPopup = False
    End Sub
    ''' <summary>
    ''' Disply Statistics based on chart type.
    ''' </summary>
    ''' <param name="param"></param>
    ''' <remarks></remarks>
    Private Sub ShowStatistics(ByVal param As String)
        ' Only these two literal keys are handled; any other string leaves Demo unchanged.
        Select Case param
            Case "FoodCostPerParticipant"
                Demo.ChartTitle = "Food Cost Per Participant"
                Demo.XTitle = "Clinics"
                Demo.YTitle = "Cost/Participant"

                ' A fresh collection replaces the bound series, so bars from a previous period
                ' never accumulate.
                Demo.Series1 = New ObservableCollection(Of SelectedChartsData)

                If AllClinicsFoodCost IsNot Nothing AndAlso AllClinicsFoodCost.Count > 0 Then
                    For Each FoodCostItem In AllClinicsFoodCost
                        Dim CostPerParticipant As Decimal? = If(FoodCostItem.ParticipantCount = 0, 0, FoodCostItem.FoodCost / FoodCostItem.ParticipantCount)
                        Demo.Series1.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(CostPerParticipant.Value), .IndependantValue = m_ClinicAlternateIDs.Item(FoodCostItem.ClinicID), .ToolTip = m_ClinicNames.Item(FoodCostItem.ClinicID), .DataPointToolTip = "Cost/Participant"})
                    Next
                End If

            Case "TotalFoodCost"
                Demo.ChartTitle = "Total Food Cost By Clinic"
                Demo.XTitle = "Clinics"
                Demo.YTitle = "Total Food Cost"

                Demo.Series1 = New ObservableCollection(Of SelectedChartsData)

                If AllClinicsFoodCost IsNot Nothing AndAlso AllClinicsFoodCost.Count > 0 Then
                    For Each FoodCostItem In AllClinicsFoodCost
                        ' Bars follow the order of AllClinicsFoodCost as returned by the model
                        ' call.
                        Demo.Series1.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(FoodCostItem.FoodCost.Value), .IndependantValue = m_ClinicAlternateIDs.Item(FoodCostItem.ClinicID), .ToolTip = m_ClinicNames.Item(FoodCostItem.ClinicID), .DataPointToolTip = "Total Food Cost"})
                    Next

                    ' XMax is set to the largest clinic cost, with Nothing values ignored by Max.
                    ' It is set only in the total-cost view; the per-participant view leaves XMax
                    ' from the last total-cost draw.
                    Demo.XMax = Convert.ToDouble(AllClinicsFoodCost.Select(Function(XValue) XValue.FoodCost).Max.Value)
                End If
        End Select
    End Sub

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Both start at 0.00 so the headline figures show zero before the first successful load.
    ''' </summary>
    Private m_TotalFoodCost As Decimal? = 0.00D
    Private m_FoodCostPerParticipant As Decimal? = 0.00D

#End Region

End Class
