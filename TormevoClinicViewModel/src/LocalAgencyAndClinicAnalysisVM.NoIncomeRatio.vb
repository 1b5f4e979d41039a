' Builds month-by-month chart series showing the percentage of certifications that fall in reports
' flagged as having no income. The month column titles and the axis settings are set first. A
' pooled series for every clinic under the selected state agency always comes next. Then,
' depending on scope, one combined series for the selected clinics, one series per local agency,
' or one series per clinic is added. Each series is a ReportResults whose ResultSet holds one
' ChartData per month, and each is added to ReportDataSet through the UI dispatcher before
' ChooseColor is called.
Imports Tormevo.Model
Imports Tormevo.Framework.Entities
Imports System.Windows
Imports System.Windows.Threading
Imports System.ServiceModel
Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports Framework.DataContractSerializer
Imports Framework.UnitOfWork
Imports Tormevo.ProxyService
Imports Tormevo.Logging
Imports System.Drawing
Imports System.Printing
Imports Tormevo.Framework

Partial Public Class LocalAgencyAndClinicAnalysisVM
    Inherits ViewModelBase

#Region " Data Tables"

#End Region

#Region "Ratio of No Income to Total Certs"
    Public Sub RatioOfNoIncomeToTotalCerts(ByVal StartDate As Date, ByVal EndDate As Date, ByVal LocalAgencies As IEnumerable(Of SelectItem), ByVal Clinics As IEnumerable(Of SelectItem))

        Dim tempClinicIDList As New List(Of Integer)
        ' DateDiff counts calendar-month boundaries crossed, not whole months, and every loop runs
        ' 0 To iMonths inclusive. For example, 15 Jan to 3 Mar gives 2, which yields three months:
        ' 01, 02 and 03. An EndDate earlier than StartDate gives a negative count, so no months
        ' are produced.
        Dim iMonths As Long = DateDiff(DateInterval.Month, StartDate, EndDate)

        Dim dteCurrentDate As Date = StartDate
        Dim dt As Date
        Dim data As List(Of ChartData)

        Dim tempReportResults As New ReportResults
        m_titleList = New List(Of String)


        ' These titles use the same "MM/yyyy" format as the category label of each ChartData, so
        ' columns and points line up by month.
        For index As Long = 0 To iMonths
            'Load Column Titles
            m_titleList.Add(dteCurrentDate.ToString("MM/yyyy"))
            dteCurrentDate = dteCurrentDate.AddMonths(1)
        Next
        ' The notification is raised only after the whole list is filled, so bound views read a
        ' complete set of titles.
        RaisePropertyChanged("TitleList")

        'assign values to X and Y axis
        m_XAxisLabel = "Months"
        m_YAxisLabel = "% Participants with No Reported Income"
        ' The Y axis starts fixed at 0 to 100 percent, and the month loops below can raise the
        ' maximum.
        m_YAxisMinimum = 0
        m_YAxisMaximum = 100
        YAxisFormat = "{0}%"

        ' A new collection is created on each call, so series from an earlier run are dropped
        ' rather than appended to.
        ReportDataSet = New ObservableCollection(Of ReportResults)
        dteCurrentDate = StartDate
        dt = StartDate
        data = New List(Of ChartData)

        ' The average series uses every clinic under the state agency, whatever was picked in
        ' LocalAgencies or Clinics.
        tempClinicIDList = GetAllClinicIDsUnderStateAgency()

        tempReportResults.Location = AppUser.SelectedStateAgency.StateAgencyName & " Average"

        For i As Long = 0 To iMonths
            dt = dteCurrentDate.AddMonths(1).AddDays(-1)
            ' The percentage starts at 0, so a month with no certification reports charts as 0
            ' rather than being skipped.
            Dim noIncomePercentage As Decimal? = 0
            Dim certificationReports = CertificationReport.GetCertificationReportsByClinicIDList(dteCurrentDate.Month, dteCurrentDate.Year, tempClinicIDList)
            Dim totalCerts As Integer = 0
            Dim totalNoIncome As Integer = 0

            For Each cert In certificationReports
                totalCerts += cert.TotalCertifications.Value
                ' A report flagged as no income adds its whole certification count to both totals.
                ' The ratio is therefore certifications in no-income reports divided by all
                ' certifications for that month.
                If cert.HasNoIncome Then
                    totalNoIncome += cert.TotalCertifications.Value
                End If
            Next

            If totalCerts <> 0 Then
                ' The fraction is rounded to two decimals, giving whole percentage points. For
                ' example, 37 of 120 is 0.3083, which rounds to 0.31 and charts as 31. Decimal
                ' Math.Round rounds halves to even by default, so 1 of 8 (0.125) becomes 0.12, or
                ' 12.
                noIncomePercentage = Math.Round(CType(totalNoIncome, Decimal) / CType(totalCerts, Decimal), 2)
            End If

            ' The fraction is multiplied by 100 to chart as a percent, matching the "{0}%" axis
            ' format. The month label and the series name come from the current month and
            ' Location.
            data.Add(New ChartData(IIf(noIncomePercentage.HasValue, noIncomePercentage.Value * 100, 0), dteCurrentDate.ToString("MM/yyyy"), tempReportResults.Location))
            ' The axis maximum is raised whenever a point would sit above it, so no value is
            ' clipped.
            If noIncomePercentage.HasValue AndAlso Convert.ToDouble(noIncomePercentage.Value * 100) > m_YAxisMaximum Then
                m_YAxisMaximum = Convert.ToDouble(noIncomePercentage.Value * 100)
            End If
            dteCurrentDate = dteCurrentDate.AddMonths(1)
        Next
        tempReportResults.ResultSet = data
        ' Invoke runs the add on the UI thread and waits for it to finish, so the series is in the
        ' collection before ChooseColor runs.
        UIDispatcher.Invoke(Sub() ReportDataSet.Add(tempReportResults))
        ChooseColor()
        ' The shared list is emptied here because the state-scope branch refills it from Clinics.
        tempClinicIDList.Clear()

        ' StateScope is tested before LocalScope, so if both are set only the state branch runs.
        ' The clinic-by-clinic branch runs only when neither is set.
        If StateScope Then
            dteCurrentDate = StartDate
            dt = StartDate
            data = New List(Of ChartData)
            tempReportResults = New ReportResults()

            ' Under state scope, all selected clinics are pooled into a single series. It is
            ' labelled with the state agency name without the " Average" suffix.
            For Each c In Clinics
                tempClinicIDList.Add(c.ID)
            Next

            tempReportResults.Location = AppUser.SelectedStateAgency.StateAgencyName

            For i As Long = 0 To iMonths
                dt = dteCurrentDate.AddMonths(1).AddDays(-1)
                Dim noIncomePercentage As Decimal? = 0
                Dim certificationReports = CertificationReport.GetCertificationReportsByClinicIDList(dteCurrentDate.Month, dteCurrentDate.Year, tempClinicIDList)
                Dim totalCerts As Integer = 0
                Dim totalNoIncome As Integer = 0

                For Each cert In certificationReports
                    totalCerts += cert.TotalCertifications.Value
                    If cert.HasNoIncome Then
                        totalNoIncome += cert.TotalCertifications.Value
                    End If
                Next

                If totalCerts <> 0 Then
                    noIncomePercentage = Math.Round(CType(totalNoIncome, Decimal) / CType(totalCerts, Decimal), 2)
                End If

                data.Add(New ChartData(IIf(noIncomePercentage.HasValue, noIncomePercentage.Value * 100, 0), dteCurrentDate.ToString("MM/yyyy"), tempReportResults.Location))
                If noIncomePercentage.HasValue AndAlso Convert.ToDouble(noIncomePercentage.Value * 100) > m_YAxisMaximum Then
                    m_YAxisMaximum = Convert.ToDouble(noIncomePercentage.Value * 100)
                End If
                dteCurrentDate = dteCurrentDate.AddMonths(1)
            Next
            tempReportResults.ResultSet = data
            UIDispatcher.Invoke(Sub() ReportDataSet.Add(tempReportResults))
            ChooseColor()
        ElseIf LocalScope Then
            ' Under local scope, each local agency gets its own series built from its own clinic
            ' IDs. Dates and data are reset per agency so months start again at StartDate.
            For Each l In LocalAgencies
                dteCurrentDate = StartDate
                dt = StartDate
                data = New List(Of ChartData)
                tempReportResults = New ReportResults()

                tempClinicIDList = GetClinicIDsForLocalAgencyID(l.ID)

                tempReportResults.Location = l.Name

                For i As Long = 0 To iMonths
                    dt = dteCurrentDate.AddMonths(1).AddDays(-1)
                    Dim noIncomePercentage As Decimal? = 0
                    Dim certificationReports = CertificationReport.GetCertificationReportsByClinicIDList(dteCurrentDate.Month, dteCurrentDate.Year, tempClinicIDList)
                    Dim totalCerts As Integer = 0
                    Dim totalNoIncome As Integer = 0

                    For Each cert In certificationReports
                        totalCerts += cert.TotalCertifications.Value
                        If cert.HasNoIncome Then
                            totalNoIncome += cert.TotalCertifications.Value
                        End If
                    Next

                    If totalCerts <> 0 Then
                        noIncomePercentage = Math.Round(CType(totalNoIncome, Decimal) / CType(totalCerts, Decimal), 2)
                    End If

                    data.Add(New ChartData(IIf(noIncomePercentage.HasValue, noIncomePercentage.Value * 100, 0), dteCurrentDate.ToString("MM/yyyy"), tempReportResults.Location))
                    If noIncomePercentage.HasValue AndAlso Convert.ToDouble(noIncomePercentage.Value * 100) > m_YAxisMaximum Then
                        m_YAxisMaximum = Convert.ToDouble(noIncomePercentage.Value * 100)
                    End If
                    dteCurrentDate = dteCurrentDate.AddMonths(1)

                Next
                tempReportResults.ResultSet = data
                UIDispatcher.Invoke(Sub() ReportDataSet.Add(tempReportResults))
                ChooseColor()

            Next
        Else

            ' Otherwise, each selected clinic gets its own series, labelled with the clinic's
            ' name.
            For Each c In Clinics
                dteCurrentDate = StartDate
                dt = StartDate
                data = New List(Of ChartData)
                tempReportResults = New ReportResults()
                ' A fresh list per clinic keeps each series limited to that one clinic instead of
                ' accumulating earlier clinics' IDs.
                tempClinicIDList = New List(Of Integer)
                tempClinicIDList.Add(c.ID)

                tempReportResults.Location = c.Name

                For i As Long = 0 To iMonths
                    dt = dteCurrentDate.AddMonths(1).AddDays(-1)
                    Dim noIncomePercentage As Decimal? = 0
                    Dim certificationReports = CertificationReport.GetCertificationReportsByClinicIDList(dteCurrentDate.Month, dteCurrentDate.Year, tempClinicIDList)

                    Dim totalCerts As Integer = 0
                    Dim totalNoIncome As Integer = 0

                    For Each cert In certificationReports
                        totalCerts += cert.TotalCertifications.Value
                        If cert.HasNoIncome Then
                            totalNoIncome += cert.TotalCertifications.Value
                        End If
                    Next

                    If totalCerts <> 0 Then
                        noIncomePercentage = Math.Round(CType(totalNoIncome, Decimal) / CType(totalCerts, Decimal), 2)
                    End If

                    data.Add(New ChartData(IIf(noIncomePercentage.HasValue, noIncomePercentage.Value * 100, 0), dteCurrentDate.ToString("MM/yyyy"), tempReportResults.Location))
                    If noIncomePercentage.HasValue AndAlso Convert.ToDouble(noIncomePercentage.Value * 100) > m_YAxisMaximum Then
                        m_YAxisMaximum = Convert.ToDouble(noIncomePercentage.Value * 100)
                    End If
                    dteCurrentDate = dteCurrentDate.AddMonths(1)

                Next
                tempReportResults.ResultSet = data
                UIDispatcher.Invoke(Sub() ReportDataSet.Add(tempReportResults))
                ChooseColor()

            Next

        End If
    End Sub
#End Region

End Class
