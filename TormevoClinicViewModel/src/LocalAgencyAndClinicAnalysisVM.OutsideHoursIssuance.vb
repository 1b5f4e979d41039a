' Builds month-by-month chart series giving the percentage of food instrument issuances made on a
' clinic's non-working day or outside its default hours. The one public method first fills the
' month titles and axis settings and replaces ReportDataSet. It then always adds an average series
' covering every clinic under the selected state agency. After that it adds either one series over
' the selected clinics (StateScope), one per selected local agency (LocalScope), or one per
' selected clinic. Every series repeats the same month windowing and classification, shares the
' running Y-axis maximum, and is added on the UI dispatcher followed by ChooseColor.
Imports System
Imports System.Windows.Threading
Imports Tormevo.Framework.Utility
Imports Tormevo.Model
Imports System.Collections.ObjectModel

Imports Tormevo.Common.WebServices

Partial Public Class LocalAgencyAndClinicAnalysisVM
    Inherits ViewModelBase

#Region "Private fields"
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' LocalAgencies is read only under LocalScope, and Clinics only under StateScope or the final
    ''' branch. If EndDate is before StartDate, DateDiff is negative and every month loop runs zero
    ''' times, giving empty titles and empty series.
    ''' </summary>
    Public Sub BenefitIssuanceOutsideNormalHoursOfOperation(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal LocalAgencies As IEnumerable(Of SelectItem), ByVal Clinics As IEnumerable(Of SelectItem))
        Dim ClinicIDList As New List(Of Integer)
        ' DateDiff counts calendar-month boundaries crossed and ignores the day. The loops run
        ' from 0 to this value inclusive, so StartDate 01/01 and EndDate 03/20 give 2 and hence
        ' three windows: 01/01–01/31, 02/01–02/28 (or 29), and 03/01–03/20, the last clipped to
        ' EndDate.
        Dim totalMonths As Long = DateDiff(DateInterval.Month, StartDate, EndDate)
        Dim dateCounterStart As DateTime = StartDate, dateCounterEnd As DateTime = StartDate
        Dim issuanceList As List(Of FoodInstrument)
        Dim outsideHoursIssuanceList As List(Of FoodInstrument)
        Dim chartDataList As List(Of ChartData)
        Dim ratio As Nullable(Of Decimal)
        Dim localInstance As ReportResults
        Dim issuanceClinic As Tormevo.Model.Clinic
        Dim showOnlyWorkingDays As Boolean
        Dim issuanceTime As TimeSpan
        Dim isIssuancedWithinHours As Boolean

        localInstance = New ReportResults

        m_titleList = New List(Of String)
        ' Titles use the same MM/yyyy format as each ChartData category at the later Add calls, so
        ' every point lines up with one title; there are totalMonths + 1 of them.
        For counter As Long = 0 To totalMonths  'chart titles will be months
            m_titleList.Add(dateCounterStart.ToString("MM/yyyy"))
            dateCounterStart = dateCounterStart.AddMonths(1)
        Next
        ' Only TitleList is announced here; the axis labels and limits are written to their
        ' backing fields without a notification in this method.
        RaisePropertyChanged("TitleList")
        m_XAxisLabel = "Months"
        m_YAxisLabel = "% Benefit Issuances Outside Normal Hours"
        m_YAxisMinimum = 0
        ' The maximum starts at 100 and is only ever raised afterwards. It is not reset between
        ' series, so it ends as the largest value over every series in this call.
        m_YAxisMaximum = 100
        YAxisFormat = "{0}%"

        ' A fresh collection drops the series of any earlier run before this run's series are
        ' added one at a time.
        ReportDataSet = New ObservableCollection(Of ReportResults)

        'Reset date counters because we use the same counters for both reports
        dateCounterStart = StartDate
        dateCounterEnd = StartDate

        chartDataList = New List(Of ChartData)
        ' The average series covers all clinics under the agency, whatever is selected in Clinics
        ' or LocalAgencies.
        ClinicIDList = GetAllClinicIDsUnderStateAgency()
        localInstance.Location = AppUser.SelectedStateAgency.StateAgencyName & " Average"
        For counter As Long = 0 To totalMonths
            ' Each window runs from the counter date to one day before the same day next
            ' month, so a StartDate of 01/15 gives 01/15 to 02/14. No window ends after
            ' EndDate. Windows match calendar months only when StartDate is the first of
            ' a month.
            dateCounterEnd = dateCounterStart.AddMonths(1).AddDays(-1)
            If dateCounterEnd > EndDate Then dateCounterEnd = EndDate
            ' Resetting per window keeps a month with no issuances at 0 instead of carrying the
            ' previous month's ratio.
            ratio = 0D
            ' One query per window per series, so the total query count is (totalMonths + 1) times
            ' the number of series.
            issuanceList = FoodInstrument.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(dateCounterStart, dateCounterEnd, ClinicIDList)
            outsideHoursIssuanceList = New List(Of FoodInstrument)
            For Each issuance As FoodInstrument In issuanceList
                ' Each issuance triggers its own clinic lookup. IssuedDate must have a value here,
                ' since .Value throws on Nothing.
                issuanceClinic = Tormevo.Model.Clinic.GetClinic(issuance.ClinicID)

                ' True when the issuance weekday is among the clinic's WorkingDays. When false,
                ' the issuance counts as outside hours whatever its time of day.
                showOnlyWorkingDays = (issuanceClinic.WorkingDays.Where(Function(day) day = issuance.IssuedDate.Value.DayOfWeek).Count() > 0)

                If showOnlyWorkingDays Then
                    isIssuancedWithinHours = False
                    issuanceTime = issuance.IssuedDate.Value.TimeOfDay
                    For Each time As ClinicDefaultHoursOfOperation In issuanceClinic.DefaultHoursOfOperation
                        ' Both bounds are inclusive, and any one interval is enough. With hours
                        ' 08:00–17:00, an issuance at 17:00:00 is inside, while one at 17:00:01 is
                        ' outside.
                        If time.StartTime <= issuanceTime AndAlso time.EndTime >= issuanceTime Then
                            isIssuancedWithinHours = True
                            Exit For
                        End If
                    Next

                    ' Reached when no interval matched, which includes a clinic with no
                    ' DefaultHoursOfOperation entries at all.
                    If isIssuancedWithinHours = False Then
                        outsideHoursIssuanceList.Add(issuance)
                    End If
                Else
                    outsideHoursIssuanceList.Add(issuance)
                End If
            Next

            If issuanceList.Count > 0 Then 'avoid from dividing by zero when there is no food instrument found
                ' The ratio is rounded to two places before scaling, so points are whole
                ' percentages: 7 outside of 9 gives 0.777… → 0.78 → 78.
                ratio = Decimal.Round(CDec(outsideHoursIssuanceList.Count) / CDec(issuanceList.Count), 2)
            End If

            ' Each point carries the percentage, the MM/yyyy category and the series name,
            ' matching localInstance.Location.
            chartDataList.Add(New ChartData(IIf(ratio.HasValue, ratio.Value * 100, 0), dateCounterStart.ToString("MM/yyyy"), localInstance.Location))
            If ratio.HasValue AndAlso (ratio.Value * 100) > m_YAxisMaximum Then
                m_YAxisMaximum = (ratio.Value * 100)
            End If
            ' The next window is built from the previous start, not from the previous end. Because
            ' AddMonths clamps to the month's last day, a StartDate of 01/31 gives starts of 02/28
            ' and then 03/28.
            dateCounterStart = dateCounterStart.AddMonths(1)
        Next

        localInstance.ResultSet = chartDataList

        'Add State Average result in the report data set.
        Shell.UIDispatcher.Invoke(Sub()
                                      ' Dispatcher.Invoke is synchronous, so the add finishes
                                      ' before localInstance is reassigned for the next series.
                                      ' The lambda captures the variable itself, so an
                                      ' asynchronous call could add a later instance instead.
                                      ReportDataSet.Add(localInstance)
                                  End Sub)
        ' Called once after each series is added, so it runs as many times as there are series.
        ChooseColor()

        ' Emptied before the StateScope branch refills it from Clinics; the other branches replace
        ' the list entirely.
        ClinicIDList.Clear()

        ' Exactly one branch adds the remaining series: one combined series for StateScope, one
        ' per agency for LocalScope, otherwise one per clinic.
        If StateScope Then
            'Reset date counters because we use the same counters for both reports
            dateCounterStart = StartDate
            dateCounterEnd = StartDate
            chartDataList = New List(Of ChartData)
            localInstance = New ReportResults

            ' Every selected clinic goes into one list, so this series pools their issuances into
            ' a single ratio per month.
            For Each obj As SelectItem In Clinics
                ClinicIDList.Add(obj.ID)
            Next

            ' The same name without " Average" keeps this series distinct from the first one.
            localInstance.Location = AppUser.SelectedStateAgency.StateAgencyName
            For counter As Long = 0 To totalMonths
                dateCounterEnd = dateCounterStart.AddMonths(1).AddDays(-1)
                If dateCounterEnd > EndDate Then dateCounterEnd = EndDate
                ratio = 0D
                issuanceList = FoodInstrument.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(dateCounterStart, dateCounterEnd, ClinicIDList)
                outsideHoursIssuanceList = New List(Of FoodInstrument)
                For Each issuance As FoodInstrument In issuanceList
                    issuanceClinic = Tormevo.Model.Clinic.GetClinic(issuance.ClinicID)

                    ' Same classification as the average series. Any change to the working-day or
                    ' hours rule must be repeated in all four copies of this loop.
                    showOnlyWorkingDays = (issuanceClinic.WorkingDays.Where(Function(day) day = issuance.IssuedDate.Value.DayOfWeek).Count() > 0)

                    If showOnlyWorkingDays Then
                        isIssuancedWithinHours = False
                        issuanceTime = issuance.IssuedDate.Value.TimeOfDay
                        For Each time As ClinicDefaultHoursOfOperation In issuanceClinic.DefaultHoursOfOperation
                            If time.StartTime <= issuanceTime AndAlso time.EndTime >= issuanceTime Then
                                isIssuancedWithinHours = True
                                Exit For
                            End If
                        Next

                        If isIssuancedWithinHours = False Then
                            outsideHoursIssuanceList.Add(issuance)
                        End If
                    Else
                        outsideHoursIssuanceList.Add(issuance)
                    End If
                Next

                If issuanceList.Count > 0 Then 'avoid from dividing by zero when there is no food instrument found
                    ratio = Decimal.Round(CDec(outsideHoursIssuanceList.Count) / CDec(issuanceList.Count), 2)
                End If

                chartDataList.Add(New ChartData(IIf(ratio.HasValue, ratio.Value * 100, 0), dateCounterStart.ToString("MM/yyyy"), localInstance.Location))
                ' Raises the same shared maximum used by the average series.
                If ratio.HasValue AndAlso (ratio.Value * 100) > m_YAxisMaximum Then
                    m_YAxisMaximum = (ratio.Value * 100)
                End If
                dateCounterStart = dateCounterStart.AddMonths(1)
            Next

            localInstance.ResultSet = chartDataList

            'Add State result in the report data set.
            Shell.UIDispatcher.Invoke(Sub()
                                          ReportDataSet.Add(localInstance)
                                      End Sub)
            ChooseColor()

        ElseIf LocalScope Then
            ' Counters, point list and result are rebuilt per agency, so each agency gets its own
            ' series named after it.
            For Each obj As SelectItem In LocalAgencies
                'Reset date counters because we use the same counters for both reports
                dateCounterStart = StartDate
                dateCounterEnd = StartDate
                chartDataList = New List(Of ChartData)
                localInstance = New ReportResults

                ' Only clinics belonging to this agency are queried, so the agency series pools
                ' them.
                ClinicIDList = GetClinicIDsForLocalAgencyID(obj.ID)
                localInstance.Location = obj.Name
                For counter As Long = 0 To totalMonths
                    dateCounterEnd = dateCounterStart.AddMonths(1).AddDays(-1)
                    If dateCounterEnd > EndDate Then dateCounterEnd = EndDate
                    ratio = 0D
                    issuanceList = FoodInstrument.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(dateCounterStart, dateCounterEnd, ClinicIDList)
                    outsideHoursIssuanceList = New List(Of FoodInstrument)
                    For Each issuance As FoodInstrument In issuanceList
                        issuanceClinic = Tormevo.Model.Clinic.GetClinic(issuance.ClinicID)

                        ' Same working-day and hours rule as the other copies; keep them in step.
                        showOnlyWorkingDays = (issuanceClinic.WorkingDays.Where(Function(day) day = issuance.IssuedDate.Value.DayOfWeek).Count() > 0)

                        If showOnlyWorkingDays Then
                            isIssuancedWithinHours = False
                            issuanceTime = issuance.IssuedDate.Value.TimeOfDay
                            For Each time As ClinicDefaultHoursOfOperation In issuanceClinic.DefaultHoursOfOperation
                                If time.StartTime <= issuanceTime AndAlso time.EndTime >= issuanceTime Then
                                    isIssuancedWithinHours = True
                                    Exit For
                                End If
                            Next

                            If isIssuancedWithinHours = False Then
                                outsideHoursIssuanceList.Add(issuance)
                            End If
                        Else
                            outsideHoursIssuanceList.Add(issuance)
                        End If
                    Next

                    If issuanceList.Count > 0 Then 'avoid from dividing by zero when there is no food instrument found
                        ratio = Decimal.Round(CDec(outsideHoursIssuanceList.Count) / CDec(issuanceList.Count), 2)
                    End If

                    chartDataList.Add(New ChartData(IIf(ratio.HasValue, ratio.Value * 100, 0), dateCounterStart.ToString("MM/yyyy"), localInstance.Location))
                    If ratio.HasValue AndAlso (ratio.Value * 100) > m_YAxisMaximum Then
                        m_YAxisMaximum = (ratio.Value * 100)
                    End If
                    dateCounterStart = dateCounterStart.AddMonths(1)
                Next

                localInstance.ResultSet = chartDataList

                'Add Local Agency result in the report data set.
                Shell.UIDispatcher.Invoke(Sub()
                                              ReportDataSet.Add(localInstance)
                                          End Sub)
                ' Runs after each agency's series is added.
                ChooseColor()
            Next
        Else
            ' One series per selected clinic, each named after that clinic.
            For Each obj As SelectItem In Clinics
                'Reset date counters because we use the same counters for both reports
                dateCounterStart = StartDate
                dateCounterEnd = StartDate
                chartDataList = New List(Of ChartData)
                localInstance = New ReportResults

                ' A fresh single-element list per clinic, so each query covers only this clinic
                ' and not the ones before it.
                ClinicIDList = New List(Of Integer)
                ClinicIDList.Add(obj.ID)
                localInstance.Location = obj.Name
                For counter As Long = 0 To totalMonths
                    dateCounterEnd = dateCounterStart.AddMonths(1).AddDays(-1)
                    If dateCounterEnd > EndDate Then dateCounterEnd = EndDate
                    ratio = 0D
                    issuanceList = FoodInstrument.GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(dateCounterStart, dateCounterEnd, ClinicIDList)
                    outsideHoursIssuanceList = New List(Of FoodInstrument)
                    For Each issuance As FoodInstrument In issuanceList
                        issuanceClinic = Tormevo.Model.Clinic.GetClinic(issuance.ClinicID)

                        ' Same working-day and hours rule as the other three copies; keep them in
                        ' step.
                        showOnlyWorkingDays = (issuanceClinic.WorkingDays.Where(Function(day) day = issuance.IssuedDate.Value.DayOfWeek).Count() > 0)

                        If showOnlyWorkingDays Then
                            isIssuancedWithinHours = False
                            issuanceTime = issuance.IssuedDate.Value.TimeOfDay

                            For Each time As ClinicDefaultHoursOfOperation In issuanceClinic.DefaultHoursOfOperation
                                If time.StartTime <= issuanceTime AndAlso time.EndTime >= issuanceTime Then
                                    isIssuancedWithinHours = True
                                    Exit For
                                End If
                            Next

                            If isIssuancedWithinHours = False Then
                                outsideHoursIssuanceList.Add(issuance)
                            End If
                        Else
                            outsideHoursIssuanceList.Add(issuance)
                        End If
                    Next

                    If issuanceList.Count > 0 Then 'avoid from dividing by zero when there is no food instrument found
                        ' With a single clinic, this is that clinic's own outside-hours share for
                        ' the window, or 0 when it issued nothing.
                        ratio = Decimal.Round(CDec(outsideHoursIssuanceList.Count) / CDec(issuanceList.Count), 2)
                    End If

                    chartDataList.Add(New ChartData(IIf(ratio.HasValue, ratio.Value * 100, 0), dateCounterStart.ToString("MM/yyyy"), localInstance.Location))
                    If ratio.HasValue AndAlso (ratio.Value * 100) > m_YAxisMaximum Then
                        m_YAxisMaximum = (ratio.Value * 100)
                    End If
                    dateCounterStart = dateCounterStart.AddMonths(1)
                Next

                localInstance.ResultSet = chartDataList

                'Add Clinic result in the report data set.
                Shell.UIDispatcher.Invoke(Sub()
                                              ReportDataSet.Add(localInstance)
                                          End Sub)
                ' Runs after each clinic's series is added, one call per clinic.
                ChooseColor()
            Next
        End If
    End Sub

#End Region

End Class
