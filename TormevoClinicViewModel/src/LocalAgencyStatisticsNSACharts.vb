' Drives a popup that compares NSA cost across local agencies and shows one agency's headline
' figures beside the state figure. A reporting-period choice, then a month for fiscal-year
' periods, triggers two loads. LoadHighLevelStatistics fills three rounded display totals from a
' single tuple. LoadGraphStatistics is passed to StartAsynchronousTasks and fills
' NSACostByLocalAgency with one tuple per agency. It then marshals a redraw onto
' Shell.UIDispatcher, where re-assigning ShowNSACostPerParticipant makes ShowStatistics rebuild
' Demo's series for the active chart type. Opening the popup resets the chart to the total-cost
' view.
Imports Tormevo.Service.Common
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Tormevo.Framework.Logging
Imports System.Windows.Threading
Public Class LocalAgencyStatisticsNSACharts
    Inherits ViewModelBase

#Region "Properties"

    ''' <summary>
    ''' Item1 is the local agency's cost per participant, Item2 the state agency's, and Item3 the
    ''' local agency's total, as copied by LoadHighLevelStatistics.
    ''' </summary>
    Public Property TotalNSACostPerParticipant As Tuple(Of Decimal, Decimal, Decimal)
    ''' <summary>
    ''' Item1 is the agency ID used as a key into the alternate-ID and name dictionaries, Item2 is
    ''' the participant divisor, and Item3 is the cost. It is written by LoadGraphStatistics and
    ''' read by ShowStatistics.
    ''' </summary>
    Public Property NSACostByLocalAgency As List(Of Tuple(Of Integer, Integer, Decimal))
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            ' Opening always forces the total-cost view. Because the setter has no equality check,
            ' this also redraws from the current list.
            If value Then ShowNSACostPerParticipant = False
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
    Public Property ShowNSACostPerParticipant As Boolean
        Get
            Return m_ShowNSACostPerParticipant
        End Get
        Set(value As Boolean)
            m_ShowNSACostPerParticipant = value
            ' Any assignment redraws, even with an unchanged value. LoadGraphStatistics relies on
            ' this to refresh the chart after new data arrives. Demo must already exist.
            If m_ShowNSACostPerParticipant = True Then
                ShowStatistics("NSACostPerParticipant")
            Else
                ShowStatistics("NSACostByLocalAgency")
            End If
            RaisePropertyChanged("ShowNSACostPerParticipant")
        End Set
    End Property
    Public Property LocalAgencyNSACostPerParticipant As Decimal
        Get
            ' Rounds only on read; the field keeps full precision. With round-half-to-even, 7.125
            ' reads as 7.12.
            Return Math.Round(m_LocalAgencyNSACostPerParticipant, 2)
        End Get
        Set(ByVal value As Decimal)
            m_LocalAgencyNSACostPerParticipant = value
            RaisePropertyChanged("LocalAgencyNSACostPerParticipant")
        End Set
    End Property
    Public Property StateAgencyNSACostPerParticipant As Decimal
        Get
            ' Read-time rounding as above, applied to the state figure from Item2.
            Return Math.Round(m_StateAgencyNSACostPerParticipant, 2)
        End Get
        Set(ByVal value As Decimal)
            m_StateAgencyNSACostPerParticipant = value
            RaisePropertyChanged("StateAgencyNSACostPerParticipant")
        End Set
    End Property
    Public Property LocalAgencyTotalNSACost As Decimal
        Get
            ' Read-time rounding as above, applied to the agency total from Item3.
            Return Math.Round(m_LocalAgencyTotalNSACost, 2)
        End Get
        Set(ByVal value As Decimal)
            m_LocalAgencyTotalNSACost = value
            RaisePropertyChanged("LocalAgencyTotalNSACost")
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
            ' Clearing the month on a year change defers both loads until a month is picked for
            ' the new year.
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
                ' Month to date loads the totals here and hands the per-agency list to
                ' StartAsynchronousTasks. LoadGraphStatistics redraws the chart once the
                ' list is loaded.
                If m_SelectedReportingPeriod.Value.Key = 1 Then 'Current Month To Date
                    ' CurrentMonthToDate is set first so both queries receive True. Clearing the
                    ' year and month sends Nothing and month 0.
                    CurrentMonthToDate = True
                    SelectedFiscalYear = Nothing
                    SelectedReportingMonth = Nothing
                    LoadHighLevelStatistics()

                    StartAsynchronousTasks(AddressOf LoadGraphStatistics)

                ElseIf m_SelectedReportingPeriod.Value.Key = 2 Then
                    ' Keys 2 and 3 only swap the year list and clear the month; neither load runs
                    ' until a month is selected. A Nothing shared list leaves FiscalYears
                    ' unchanged.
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
                ' Month key 13 means the whole fiscal year and is passed to both queries as
                ' ShowForAllMonths.
                If m_SelectedReportingMonth.Value.Key = 13 Then
                    ShowForAllMonths = True
                Else
                    ShowForAllMonths = False
                End If

                ' Both loads run only when a fiscal year is also selected: the totals first and
                ' synchronously, then the per-agency list through StartAsynchronousTasks.
                If SelectedFiscalYear IsNot Nothing Then
                    LoadHighLevelStatistics()
                    StartAsynchronousTasks(AddressOf LoadGraphStatistics)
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
    ''' The LocalAgencyStatisticsNSACharts constructor.
    ''' </summary>
    ''' <param name="LocalAgencyID"></param>
    Public Sub New(ByVal LocalAgencyID As Integer, ByVal LocalAgencyAlternateIDs As Dictionary(Of Integer, String), ByVal LocalAgencyNames As Dictionary(Of Integer, String))
        'Set up member variables
        m_LocalAgencyID = LocalAgencyID
        ' Both dictionaries are keyed by agency ID. Every Item1 returned in NSACostByLocalAgency
        ' must be a key in each, because ShowStatistics looks them up with Item.
        m_LocalAgencyAlternateIDs = LocalAgencyAlternateIDs
        m_LocalAgencyNames = LocalAgencyNames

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
    ''' Load NSA Graph statistics - NSA Cost By Local Agency, NSA Cost Per Participant
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadGraphStatistics()
        NSACostByLocalAgency = New List(Of Tuple(Of Integer, Integer, Decimal))

        ' When no month is selected, month key 0 is sent, matching the high-level query's
        ' arguments.
        NSACostByLocalAgency = Model.LocalAgency.GetNSACostForLocalAgencies(CurrentMonthToDate,
                                                                            If(SelectedFiscalYear IsNot Nothing, SelectedFiscalYear.FiscalyearVM, Nothing),
                                                                            If(SelectedReportingMonth.HasValue, SelectedReportingMonth.Value.Key, 0),
                                                                            ShowForAllMonths, m_LocalAgencyID)

        ' Rebuild the chart for the current chart type on the UI thread once the list is loaded.
        Shell.UIDispatcher.BeginInvoke(New Action(Sub()
                                                      ' Re-assigning the field's own value routes through
                                                      ' the setter, which redraws and raises the change
                                                      ' notification in one step. The Demo check skips
                                                      ' drawing before construction finishes.
                                                      If Demo IsNot Nothing Then ShowNSACostPerParticipant = m_ShowNSACostPerParticipant
                                                  End Sub))
    End Sub

    ''' <summary>
    ''' Load High Level statistics - NSA Cost Per Participant, Total NSA Cost
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadHighLevelStatistics()
        ' The model call must return a tuple; its three items feed the rounded display properties,
        ' each of which raises its own notification.
        TotalNSACostPerParticipant = Model.LocalAgency.GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate,
                                    If(SelectedFiscalYear IsNot Nothing, SelectedFiscalYear.FiscalyearVM, Nothing),
                                    If(SelectedReportingMonth.HasValue, SelectedReportingMonth.Value.Key, 0),
                                    ShowForAllMonths, m_LocalAgencyID)

        LocalAgencyNSACostPerParticipant = TotalNSACostPerParticipant.Item1
        StateAgencyNSACostPerParticipant = TotalNSACostPerParticipant.Item2
        LocalAgencyTotalNSACost = TotalNSACostPerParticipant.Item3
    End Sub
    ''' <summary>
    ''' Close the popup without doing anything.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnCancel(ByVal e As Object)
        ' Only hides the popup; the loaded lists and selections are kept for reopening.
        ShowPopup = False
    End Sub
    ''' <summary>
    ''' Disply Statistics based on chart type.
    ''' </summary>
    ''' <param name="param"></param>
    ''' <remarks></remarks>
    Private Sub ShowStatistics(ByVal param As String)
        ' Only these two literal keys are handled; any other value leaves Demo unchanged.
        Select Case param
            Case "NSACostPerParticipant"
                Demo.ChartTitle = "Local Agency NSA Cost Per Participant"
                Demo.XTitle = "Local Agencies"
                Demo.YTitle = "Cost/Participant"

                ' A new collection replaces the bound series instead of appending to the previous
                ' period's bars.
                Demo.Series1 = New ObservableCollection(Of SelectedChartsData)

                If NSACostByLocalAgency IsNot Nothing AndAlso NSACostByLocalAgency.Count > 0 Then
                    ' The width grows 60 per agency, so 12 agencies give 720. An empty or Nothing
                    ' list leaves the previous width in place.
                    Demo.ChartWidth = NSACostByLocalAgency.Count * 60
                    For Each NSACostItem In NSACostByLocalAgency
                        ' A zero divisor charts as 0. For example, a cost of 4500 over 150
                        ' participants gives 30, unrounded.
                        Dim CostPerParticipant As Decimal = If(NSACostItem.Item2 <> 0, (NSACostItem.Item3 / NSACostItem.Item2), Decimal.Zero)
                        Demo.Series1.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(CostPerParticipant), .IndependantValue = m_LocalAgencyAlternateIDs.Item(NSACostItem.Item1), .ToolTip = m_LocalAgencyNames.Item(NSACostItem.Item1), .DataPointToolTip = "Cost/Participant"})
                    Next
                End If

            Case "NSACostByLocalAgency"
                Demo.ChartTitle = "Local Agency NSA Cost"
                Demo.XTitle = "Local Agencies"
                Demo.YTitle = "Total NSA Cost"

                Demo.Series1 = New ObservableCollection(Of SelectedChartsData)

                If NSACostByLocalAgency IsNot Nothing AndAlso NSACostByLocalAgency.Count > 0 Then
                    ' Same width rule as the per-participant view, so switching views keeps the
                    ' bar spacing.
                    Demo.ChartWidth = NSACostByLocalAgency.Count * 60
                    For Each NSACostItem In NSACostByLocalAgency
                        ' Total cost per agency is charted unrounded, in the order the model call
                        ' returned the list.
                        Demo.Series1.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(NSACostItem.Item3), .IndependantValue = m_LocalAgencyAlternateIDs.Item(NSACostItem.Item1), .ToolTip = m_LocalAgencyNames.Item(NSACostItem.Item1), .DataPointToolTip = "Total NSA Cost"})
                    Next
                End If
        End Select
    End Sub

#End Region

#Region "Private Variables"

    'Popup Variables
    Private m_Demo As Demo
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Holds the active chart type. It is read back by the dispatcher callback, so a redraw after a
    ''' load keeps whichever view the user last chose.
    ''' </summary>
    Private m_ShowNSACostPerParticipant As Boolean
    Private m_LocalAgencyNSACostPerParticipant As Decimal
    Private m_StateAgencyNSACostPerParticipant As Decimal
    Private m_LocalAgencyTotalNSACost As Decimal
    Private m_LocalAgencyID As Integer
    Private m_LocalAgencyAlternateIDs As Dictionary(Of Integer, String)
    Private m_LocalAgencyNames As Dictionary(Of Integer, String)

    'Month Specific Screen Variables
    Private m_CurrentMonthToDate As Boolean
    Private m_FiscalYears As ObservableCollection(Of FiscalYearHelperClass)
    Private m_SelectedFiscalYear As FiscalYearHelperClass
    Private m_SelectedReportingPeriod As KeyValuePair(Of Integer, String)?
    Private m_SelectedReportingMonth As KeyValuePair(Of Integer, String)?
    Private m_ShowForAllMonths As Boolean

#End Region

End Class
