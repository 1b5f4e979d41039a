' Builds two month-by-month percentage charts for the clinic analysis view. The first shows
' infants as a share of all participants. The second shows formula issuances per pregnant or
' non-breastfeeding postpartum woman. Both methods follow the same path: they fill one MM/yyyy
' title per month, reset the axis settings and ReportDataSet, add a first row averaged over every
' clinic under the selected state agency, then add more rows for StateScope, for LocalScope, or
' otherwise one row per selected clinic. Each row is a ReportResults with one ChartData point per
' month, added through Shell.UIDispatcher and followed by ChooseColor.
Imports System.Windows.Threading
Imports Tormevo.Model

Partial Public Class LocalAgencyAndClinicAnalysisVM
    Inherits ViewModelBase

#Region " Properties "

#End Region

#Region "Report Generators"

#Region "Infants to Participants + Pregnant Women For Each Month"

    ''' <summary>
    ''' Queries participants once per month for each row, including the state average row. For
    ''' example, 12 months with 5 clinic rows makes 12 × 6 = 72 calls to
    ''' GetParticipantsByClinicIDList.
    ''' </summary>
    Public Sub RatioOfInfantsToParticipants(ByVal StartDate As Date, ByVal EndDate As Date, ByVal LocalAgencies As IEnumerable(Of SelectItem), ByVal Clinics As IEnumerable(Of SelectItem))

        Dim ClinicList As New List(Of Integer)
        Dim GrandTotalInfantCount As Int32
        ' DateDiff counts month boundaries crossed, not whole months. Start 01/15 and end 03/02
        ' gives 2, so the loops run for x = 0, 1 and 2 and cover January through March.
        Dim DateDifference As Int64 = DateDiff(DateInterval.Month, StartDate, EndDate)
        Dim MonthsIn As Date = StartDate
        Dim oNewReportRow As New ReportResults
        m_titleList = New List(Of String)
        Dim AverageMonthsIn As Date
        Dim oNewChartEntries As List(Of ChartData)
        Dim x As Long

        ' Walks MonthsIn past EndDate to build the titles, which is why MonthsIn is set back to
        ' StartDate before the data loops.
        For x = 0 To DateDifference
            m_titleList.Add(MonthsIn.ToString("MM/yyyy"))
            MonthsIn = MonthsIn.AddMonths(1)
        Next
        ' m_titleList is a field assigned directly, so the change must be announced by hand for
        ' anything bound to TitleList.
        RaisePropertyChanged("TitleList")
        m_XAxisLabel = "Months"
        m_YAxisLabel = "Ratio of Infants to Total Participants"
        m_YAxisMinimum = 0
        ' The maximum starts at 100 and the loops below only ever raise it, never lower it.
        m_YAxisMaximum = 100
        ' Chart values are already multiplied by 100 before they are stored, so this format only
        ' appends the percent sign.
        YAxisFormat = "{0}%"
        ' A fresh collection drops the rows of any earlier run; every row after this is added
        ' through the UI dispatcher.
        ReportDataSet = New ObservableCollection(Of ReportResults)
        MonthsIn = StartDate

        AverageMonthsIn = StartDate
        oNewChartEntries = New List(Of ChartData)
        ' The average row always spans all clinics under the state agency, whatever scope or
        ' selection the caller passed.
        ClinicList = GetAllClinicIDsUnderStateAgency()

        oNewReportRow.Location = AppUser.SelectedStateAgency.StateAgencyName & " Average"
        For x = 0 To DateDifference
            ' The cutoff is one day before the same day of the following month. A MonthsIn of
            ' 01/01 gives 01/31, and a MonthsIn of 01/15 gives 02/14.
            AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
            Dim dblInfantRatio As Decimal? = 0
            Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
            ' Only participants whose birth date plus the days from
            ' GetDaysInYearToDetermineInfantWicCategory reaches the end of the reported month count as
            ' infants. Everyone returned for the month stays in the denominator.
            Dim InfantCount As Int32 = (From selInfants In InfantParticipants Where selInfants.DateOfBirth.AddDays(Age.GetDaysInYearToDetermineInfantWicCategory(selInfants.DateOfBirth)) >= AverageMonthsIn.Date).Count

            ' A month with no participants keeps the ratio at 0, so it is plotted as 0% and no
            ' division by zero happens.
            If InfantParticipants.Count <> 0 Then
                ' VB's / divides as Double before CDec and rounding to two places. For example, 1
                ' infant of 3 participants gives 0.333… → 0.33 → 33%, and 3 of 8 gives 0.375 →
                ' 0.38 → 38%.
                dblInfantRatio = Decimal.Round(CDec(InfantCount / InfantParticipants.Count), 2)
            End If
            ' Each point carries the percentage, the month label that matches TitleList, and the
            ' row's Location, so series and axis line up by month.
            oNewChartEntries.Add(New ChartData(IIf(dblInfantRatio.HasValue, dblInfantRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))

            ' InfantCount is a filtered subset of InfantParticipants, so this ratio never passes
            ' 1.00 and the maximum stays at 100 in this report.
            If dblInfantRatio.HasValue AndAlso dblInfantRatio * 100 > m_YAxisMaximum Then
                m_YAxisMaximum = dblInfantRatio * 100
            End If

            MonthsIn = MonthsIn.AddMonths(1)
        Next
        oNewReportRow.ResultSet = oNewChartEntries

        ' Invoke waits for the UI thread to finish, so the row is in ReportDataSet before
        ' ChooseColor runs and before the next row is built.
        Shell.UIDispatcher.Invoke(Sub()
                                      ReportDataSet.Add(oNewReportRow)
                                      m_XAxisLabel = cmdMonthsLabel
                                  End Sub)

        ChooseColor()
        ' The StateScope branch appends to ClinicList, so the IDs from the average row must be
        ' removed first or they would be counted again.
        ClinicList.Clear()
        ' Exactly one branch runs. StateScope pools the chosen clinics into one row, LocalScope
        ' adds one row per agency, and anything else adds one row per clinic.
        If StateScope Then
            MonthsIn = StartDate
            AverageMonthsIn = StartDate
            oNewChartEntries = New List(Of ChartData)
            ' All selected clinics go into one list, so their participants are counted together as
            ' a single combined row.
            For Each oClinic In Clinics
                ClinicList.Add(oClinic.ID)
            Next
            oNewReportRow = New ReportResults
            ' This name has no " Average" suffix, which sets this row apart from the first row in
            ' the legend.
            oNewReportRow.Location = AppUser.SelectedStateAgency.StateAgencyName
            For x = 0 To DateDifference

                AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
                Dim dblInfantRatio As Decimal? = 0
                Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
                Dim InfantCount As Int32 = (From selInfants In InfantParticipants Where selInfants.DateOfBirth.AddDays(Age.GetDaysInYearToDetermineInfantWicCategory(selInfants.DateOfBirth)) >= AverageMonthsIn.Date).Count

                If InfantParticipants.Count <> 0 Then
                    dblInfantRatio = Decimal.Round(CDec(InfantCount / InfantParticipants.Count), 2)
                End If

                oNewChartEntries.Add(New ChartData(IIf(dblInfantRatio.HasValue, dblInfantRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))
                If dblInfantRatio.HasValue AndAlso dblInfantRatio * 100 > m_YAxisMaximum Then
                    m_YAxisMaximum = dblInfantRatio * 100
                End If
                MonthsIn = MonthsIn.AddMonths(1)
            Next
            oNewReportRow.ResultSet = oNewChartEntries

            Shell.UIDispatcher.Invoke(Sub()
                                          ReportDataSet.Add(oNewReportRow)

                                      End Sub)
            ChooseColor()
        ElseIf LocalScope Then
            ' Each agency gets its own row. Month, list and row are reset per agency so no data
            ' carries over between agencies.
            For Each SelectedAgency In LocalAgencies
                MonthsIn = StartDate
                AverageMonthsIn = StartDate
                oNewChartEntries = New List(Of ChartData)
                oNewReportRow = New ReportResults
                ' Replaces the list with this agency's clinic IDs rather than adding to the
                ' previous agency's IDs.
                ClinicList = GetClinicIDsForLocalAgencyID(SelectedAgency.ID)
                oNewReportRow.Location = SelectedAgency.Name
                For x = 0 To DateDifference
                    AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
                    Dim dblInfantRatio As Decimal? = 0
                    Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
                    Dim InfantCount As Int32 = (From selInfants In InfantParticipants Where selInfants.DateOfBirth.AddDays(Age.GetDaysInYearToDetermineInfantWicCategory(selInfants.DateOfBirth)) >= AverageMonthsIn.Date).Count

                    If InfantParticipants.Count <> 0 Then
                        dblInfantRatio = Decimal.Round(CDec(InfantCount / InfantParticipants.Count), 2)
                    End If
                    oNewChartEntries.Add(New ChartData(IIf(dblInfantRatio.HasValue, dblInfantRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))
                    If dblInfantRatio.HasValue AndAlso dblInfantRatio * 100 > m_YAxisMaximum Then
                        m_YAxisMaximum = dblInfantRatio * 100
                    End If
                    MonthsIn = MonthsIn.AddMonths(1)
                Next
                oNewReportRow.ResultSet = oNewChartEntries

                Shell.UIDispatcher.Invoke(Sub()
                                              ReportDataSet.Add(oNewReportRow)

                                          End Sub)
                ChooseColor()
            Next
        Else

            ' Reached when neither StateScope nor LocalScope is set; each selected clinic becomes
            ' a separate row named after it.
            For Each oClinic In Clinics
                MonthsIn = StartDate
                AverageMonthsIn = StartDate
                oNewChartEntries = New List(Of ChartData)
                oNewReportRow = New ReportResults
                ' A new one-item list per clinic ensures each month's query covers only that
                ' clinic.
                ClinicList = New List(Of Integer)
                ClinicList.Add(oClinic.ID)
                oNewReportRow.Location = oClinic.Name
                For x = 0 To DateDifference
                    AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
                    Dim dblInfantRatio As Decimal? = 0
                    Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
                    Dim InfantCount As Int32 = (From selInfants In InfantParticipants Where selInfants.DateOfBirth.AddDays(Age.GetDaysInYearToDetermineInfantWicCategory(selInfants.DateOfBirth)) >= AverageMonthsIn.Date).Count

                    If InfantParticipants.Count <> 0 Then
                        dblInfantRatio = Decimal.Round(CDec(InfantCount / InfantParticipants.Count), 2)
                    End If
                    oNewChartEntries.Add(New ChartData(IIf(dblInfantRatio.HasValue, dblInfantRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))
                    If dblInfantRatio.HasValue AndAlso dblInfantRatio * 100 > m_YAxisMaximum Then
                        m_YAxisMaximum = dblInfantRatio * 100
                    End If
                    MonthsIn = MonthsIn.AddMonths(1)
                Next
                oNewReportRow.ResultSet = oNewChartEntries

                Shell.UIDispatcher.Invoke(Sub()
                                              ReportDataSet.Add(oNewReportRow)

                                          End Sub)
                ChooseColor()
            Next
        End If


    End Sub
#End Region

#Region " Ratio of Formula to Post Partum Women for Each Month"

    ''' <summary>
    ''' Follows the same row and scope layout as RatioOfInfantsToParticipants. Only the numerator,
    ''' the denominator and the axis label differ.
    ''' </summary>
    Public Sub RatioOfFormulaIssuanceToPostPartumWomen(ByVal StartDate As Date, ByVal EndDate As Date, ByVal LocalAgencies As IEnumerable(Of SelectItem), ByVal Clinics As IEnumerable(Of SelectItem))

        Dim ClinicList As New List(Of Integer)
        Dim DateDifference As Int64 = DateDiff(DateInterval.Month, StartDate, EndDate)
        Dim MonthsIn As Date = StartDate
        Dim oNewReportRow As New ReportResults
        m_titleList = New List(Of String)
        Dim AverageMonthsIn As Date
        Dim oNewChartEntries As List(Of ChartData)
        Dim x As Long

        For x = 0 To DateDifference
            m_titleList.Add(MonthsIn.ToString("MM/yyyy"))
            MonthsIn = MonthsIn.AddMonths(1)
        Next
        RaisePropertyChanged("TitleList")
        m_XAxisLabel = "Months"
        m_YAxisLabel = "Ratio of Formula Issuance to Post Partum Women"
        m_YAxisMinimum = 0
        m_YAxisMaximum = 100
        YAxisFormat = "{0}%"
        ReportDataSet = New ObservableCollection(Of ReportResults)
        MonthsIn = StartDate

        AverageMonthsIn = StartDate
        oNewChartEntries = New List(Of ChartData)
        ' As in the infant report, the first row pools every clinic under the state agency,
        ' whatever the caller's selection.
        ClinicList = GetAllClinicIDsUnderStateAgency()

        oNewReportRow.Location = AppUser.SelectedStateAgency.StateAgencyName & " Average"
        For x = 0 To DateDifference
            ' Computed for parity with the infant report; the formula ratio below depends only on
            ' month, year and clinic list.
            AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
            Dim dblFormulaRatio As Decimal? = 0
            Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
            ' OfType keeps only Woman instances, and the filter keeps Pregnant and
            ' PostPartumNonBreastfeeding categories. The query runs again each time Count is read.
            Dim PregnantPlusPostPartumWomen = (From _In In InfantParticipants.OfType(Of Woman)() Where _In.WicCategory = WicCategory.Pregnant Or _In.WicCategory = WicCategory.PostPartumNonBreastfeeding)
            ' Issuances are counted by their own query for the same month, year and clinics,
            ' independent of which women passed the filter above.
            Dim FormulaIssuances = Individual.GetFormulaIssuancesByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)

            ' With no matching women the ratio stays 0 and is plotted as 0%, which also avoids
            ' dividing by zero.
            If PregnantPlusPostPartumWomen.Count <> 0 Then
                ' The numerator is not a subset of the denominator, so the ratio can exceed 1. For
                ' example, 30 issuances for 20 women gives 1.5, plotted as 150%.
                dblFormulaRatio = Decimal.Round(CDec(FormulaIssuances.Count / PregnantPlusPostPartumWomen.Count), 2)


            End If
            oNewChartEntries.Add(New ChartData(IIf(dblFormulaRatio.HasValue, dblFormulaRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))

            ' Any percentage over 100 raises the shared axis maximum. Because later rows only
            ' raise it further, the axis ends at the highest value across all rows.
            If dblFormulaRatio.HasValue AndAlso dblFormulaRatio * 100 > m_YAxisMaximum Then
                m_YAxisMaximum = dblFormulaRatio * 100
            End If

            MonthsIn = MonthsIn.AddMonths(1)
        Next
        oNewReportRow.ResultSet = oNewChartEntries

        Shell.UIDispatcher.Invoke(Sub()
                                      ReportDataSet.Add(oNewReportRow)
                                      m_XAxisLabel = cmdMonthsLabel
                                  End Sub)

        ChooseColor()
        ' Empties the state-wide ID list so the pooled StateScope row holds only the clinics
        ' passed in.
        ClinicList.Clear()
        If StateScope Then
            MonthsIn = StartDate
            AverageMonthsIn = StartDate
            oNewChartEntries = New List(Of ChartData)
            ' The selected clinics are pooled, so issuances and women are summed across them
            ' before dividing.
            For Each oClinic In Clinics
                ClinicList.Add(oClinic.ID)
            Next
            oNewReportRow = New ReportResults
            oNewReportRow.Location = AppUser.SelectedStateAgency.StateAgencyName
            For x = 0 To DateDifference

                AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
                Dim dblFormulaRatio As Decimal? = 0
                Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
                Dim PregnantPlusPostPartumWomen = (From _In In InfantParticipants.OfType(Of Woman)() Where _In.WicCategory = WicCategory.Pregnant Or _In.WicCategory = WicCategory.PostPartumNonBreastfeeding)
                Dim FormulaIssuances = Individual.GetFormulaIssuancesByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)

                If PregnantPlusPostPartumWomen.Count <> 0 Then
                    dblFormulaRatio = Decimal.Round(CDec(FormulaIssuances.Count / PregnantPlusPostPartumWomen.Count), 2)


                End If

                oNewChartEntries.Add(New ChartData(IIf(dblFormulaRatio.HasValue, dblFormulaRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))
                If dblFormulaRatio.HasValue AndAlso dblFormulaRatio * 100 > m_YAxisMaximum Then
                    m_YAxisMaximum = dblFormulaRatio * 100
                End If
                MonthsIn = MonthsIn.AddMonths(1)
            Next
            oNewReportRow.ResultSet = oNewChartEntries

            Shell.UIDispatcher.Invoke(Sub()
                                          ReportDataSet.Add(oNewReportRow)

                                      End Sub)
            ChooseColor()
        ElseIf LocalScope Then
            For Each SelectedAgency In LocalAgencies
                MonthsIn = StartDate
                AverageMonthsIn = StartDate
                oNewChartEntries = New List(Of ChartData)
                oNewReportRow = New ReportResults
                ' Both the women and the issuance queries for this agency use this list, keeping
                ' the two counts over the same clinics.
                ClinicList = GetClinicIDsForLocalAgencyID(SelectedAgency.ID)
                oNewReportRow.Location = SelectedAgency.Name
                For x = 0 To DateDifference
                    AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
                    Dim dblFormulaRatio As Decimal? = 0
                    Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
                    Dim PregnantPlusPostPartumWomen = (From _In In InfantParticipants.OfType(Of Woman)() Where _In.WicCategory = WicCategory.Pregnant Or _In.WicCategory = WicCategory.PostPartumNonBreastfeeding)
                    Dim FormulaIssuances = Individual.GetFormulaIssuancesByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)

                    If PregnantPlusPostPartumWomen.Count <> 0 Then
                        dblFormulaRatio = Decimal.Round(CDec(FormulaIssuances.Count / PregnantPlusPostPartumWomen.Count), 2)

                    End If
                    oNewChartEntries.Add(New ChartData(IIf(dblFormulaRatio.HasValue, dblFormulaRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))
                    If dblFormulaRatio.HasValue AndAlso dblFormulaRatio * 100 > m_YAxisMaximum Then
                        m_YAxisMaximum = dblFormulaRatio * 100
                    End If
                    MonthsIn = MonthsIn.AddMonths(1)
                Next
                oNewReportRow.ResultSet = oNewChartEntries

                Shell.UIDispatcher.Invoke(Sub()
                                              ReportDataSet.Add(oNewReportRow)

                                          End Sub)
                ChooseColor()
            Next
        Else

            For Each oClinic In Clinics
                MonthsIn = StartDate
                AverageMonthsIn = StartDate
                oNewChartEntries = New List(Of ChartData)
                oNewReportRow = New ReportResults
                ' One ID per list keeps each clinic's issuances and women apart from the other
                ' clinics' counts.
                ClinicList = New List(Of Integer)
                ClinicList.Add(oClinic.ID)
                oNewReportRow.Location = oClinic.Name
                For x = 0 To DateDifference
                    AverageMonthsIn = MonthsIn.AddMonths(1).AddDays(-1)
                    Dim dblFormulaRatio As Decimal? = 0
                    Dim InfantParticipants As List(Of Individual) = Individual.GetParticipantsByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)
                    Dim PregnantPlusPostPartumWomen = (From _In In InfantParticipants.OfType(Of Woman)() Where _In.WicCategory = WicCategory.Pregnant Or _In.WicCategory = WicCategory.PostPartumNonBreastfeeding)
                    Dim FormulaIssuances = Individual.GetFormulaIssuancesByClinicIDList(MonthsIn.Month, MonthsIn.Year, ClinicList)

                    If PregnantPlusPostPartumWomen.Count <> 0 Then
                        dblFormulaRatio = Decimal.Round(CDec(FormulaIssuances.Count / PregnantPlusPostPartumWomen.Count), 2)


                    End If
                    oNewChartEntries.Add(New ChartData(IIf(dblFormulaRatio.HasValue, dblFormulaRatio * 100, 0), MonthsIn.ToString("MM/yyyy"), oNewReportRow.Location))
                    If dblFormulaRatio.HasValue AndAlso dblFormulaRatio * 100 > m_YAxisMaximum Then
                        m_YAxisMaximum = dblFormulaRatio * 100
                    End If
                    MonthsIn = MonthsIn.AddMonths(1)
                Next
                oNewReportRow.ResultSet = oNewChartEntries

                Shell.UIDispatcher.Invoke(Sub()
                                              ReportDataSet.Add(oNewReportRow)

                                          End Sub)
                ' Runs once per clinic row, after that row is already in ReportDataSet.
                ChooseColor()
            Next
        End If


    End Sub

#End Region

#End Region

End Class
