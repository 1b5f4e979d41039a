Imports System.Data

Namespace Tormevo.Model

    ''' <summary>
    ''' FNS798 report: result passed between the view models and the data services.
    ''' </summary>
    Public Class FNS798Report
        Inherits ModelBase

        ''' <summary>
        ''' Folder under the user's temp directory where the report files are written.
        ''' </summary>
        Public Const ReportFolder As String = "FNS798"

        Public Property Comment As String
        Public Property Description As String
        Public Property Filename As String
        Public Property ForecastModel As ForecastModel
        Public Property IsExported As Boolean
        Public Property IsImported As Boolean
        Public Property ParticipationMonthID As Integer
        Public Property Version As String
        Public Property ctReportStatusID As Integer

        Public Property ForecastModelID As Integer
        Public Property GeneratedByAppUser As AppUser
        Public Property GeneratedByAppUserID As Integer
        Public Property GeneratedDate As Date
        Public Property ServerName As String
        Public Property StateAgencyID As Integer

        ''' <summary>The reports made or imported for the participation month.</summary>
        Public Shared Function GetFNS798ReportByParticipationMonthID(ParticipationMonthID As Integer) As List(Of FNS798Report)
            Return DataServicesFactory.GetFinanceDataService().GetFNS798ReportByParticipationMonthID(ParticipationMonthID)
        End Function

        ''' <summary>Saves the report record with the content of its file; a new record takes its ID.</summary>
        Public Sub Save(Content As Byte())
            ID = DataServicesFactory.GetFinanceDataService().SaveFNS798Report(Me, Content)
        End Sub

        ''' <summary>Lets go of an Excel object the report was built in.</summary>
        Public Shared Sub releaseObject(ComObject As Object)
            If ComObject IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(ComObject) Then Runtime.InteropServices.Marshal.ReleaseComObject(ComObject)
        End Sub

        ''' <summary>Saves the report record (its comment, status...), keeping the stored file content.</summary>
        Public Sub Save()
            Save(Nothing)
        End Sub

        ''' <summary>
        ''' The FNS-798 figures of the state agency for the federal fiscal year holding the month, one
        ''' column per participation month of the year (column 0 names the line), the months after the
        ''' selected one left empty (DBNull). Tables, in the order the 798 maps read them: 0 food
        ''' obligation estimates (row 0 the 798 forecast model's projected food expenditures, row 1 its
        ''' projected rebates); 1 actual food outlays (row 0 paid food instruments, row 3 rebates of the
        ''' month's redemptions); 2 participation (row 0 the participations of the month); 3 NSA costs
        ''' (row 0 the local agencies' NSA expenditures); 4 grant transactions (row 0: column 1 the
        ''' food grant, column 2 the NSA grant of the year). Lines the saved records do not give stay empty.
        ''' </summary>
        Public Function GenerateReport(StateAgencyID As Integer, Month As ParticipationMonth) As DataSet
            Dim year = FiscalYear.GetFederal().FirstOrDefault(Function(y) y.StartDate.Date <= Month.StartDate.Date AndAlso y.EndDate.Date >= Month.StartDate.Date)
            Dim months = If(year Is Nothing, New List(Of ParticipationMonth) From {Month}, ParticipationMonth.GetInRange(year.StartDate, year.EndDate).OrderBy(Function(m) m.StartDate).Take(12).ToList())
            Dim reported = months.Where(Function(m) m.StartDate.Date <= Month.StartDate.Date).ToList()
            Dim model = ForecastModel.Get798Model(StateAgencyID)
            Dim projections = If(model Is Nothing OrElse reported.Count = 0, New List(Of Projection), model.GetMonthlyProjections(reported.First().StartDate, reported.Last().EndDate).ToList())
            Dim byMonth = Function(m As ParticipationMonth) projections.FirstOrDefault(Function(p) p.ParticipationMonth IsNot Nothing AndAlso p.ParticipationMonth.ID = m.ID)

            Dim report As New DataSet("FNS798")
            Dim estimates = MonthTable("FoodObligationEstimates", months, 2)
            Dim outlays = MonthTable("ActualFoodOutlays", months, 10)
            Dim participation = MonthTable("Participation", months, 11)
            Dim nsa = MonthTable("NSACosts", months, 9)
            For Each m In reported
                Dim p = byMonth(m)
                If p Is Nothing Then Continue For
                Dim column = months.IndexOf(m) + 1
                estimates.Rows(0)(column) = p.Projected.FoodExpenditures
                estimates.Rows(1)(column) = p.Projected.Rebates
                outlays.Rows(0)(column) = p.Current.FoodExpenditures
                outlays.Rows(3)(column) = p.Current.Rebates
                participation.Rows(0)(column) = p.Current.NumberOfParticipants
            Next
            If year IsNot Nothing Then
                Dim agencyIDs = LocalAgency.GetLocalAgenciesByStateAgencyID(StateAgencyID).Select(Function(l) l.ID).ToList()
                Dim costs = LocalAgency.GetNSACostForLocalAgencies(False, year, 13, True, 0).Where(Function(c) agencyIDs.Contains(c.Item1)).ToList()
                For Each m In reported
                    nsa.Rows(0)(months.IndexOf(m) + 1) = costs.Where(Function(c) c.Item2 = m.Month).Sum(Function(c) c.Item3)
                Next
            End If
            Dim transactions As New DataTable("Transactions")
            For Each name In {"Line", "A", "B", "C"}
                transactions.Columns.Add(name, GetType(Object))
            Next
            For i = 1 To 22
                transactions.Rows.Add(transactions.NewRow())
            Next
            If year IsNot Nothing Then
                transactions.Rows(0)(0) = "Grant"
                transactions.Rows(0)(1) = GrantAllocation.GetFundAmountByFiscalYear(StateAgencyID, Fund.GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoriesEnum.Food, year.ID), year.ID)
                transactions.Rows(0)(2) = GrantAllocation.GetFundAmountByFiscalYear(StateAgencyID, Fund.GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoriesEnum.NSA, year.ID), year.ID)
            End If
            report.Tables.Add(estimates)
            report.Tables.Add(outlays)
            report.Tables.Add(participation)
            report.Tables.Add(nsa)
            report.Tables.Add(transactions)
            Return report
        End Function

        ''' <summary>A table of that many empty lines, with a name column and one column per month.</summary>
        Private Shared Function MonthTable(Name As String, Months As List(Of ParticipationMonth), Lines As Integer) As DataTable
            Dim table As New DataTable(Name)
            table.Columns.Add("Line", GetType(Object))
            For i = 0 To 11
                table.Columns.Add(If(i < Months.Count, Months(i).Description, "Month" & (i + 1)), GetType(Object))
            Next
            For i = 1 To Lines
                Dim row = table.NewRow()
                row(0) = Name & " " & i
                table.Rows.Add(row)
            Next
            Return table
        End Function

        ''' <summary>
        ''' The FNS-798 workbook in a new Excel instance (the caller saves it and quits): one worksheet per
        ''' table of GenerateReport, through the month (MonthlyReport) or for the whole year; with the
        ''' addendum, a worksheet of the NSA cost of each local agency. Nothing where Excel is not installed.
        ''' </summary>
        Public Function Generate798Report(StateAgencyID As Integer, Month As ParticipationMonth, IncludeAddendum As Boolean, MonthlyReport As Boolean) As Microsoft.Office.Interop.Excel.Application
            Dim reportMonth = Month
            If Not MonthlyReport Then
                Dim year = FiscalYear.GetFederal().FirstOrDefault(Function(y) y.StartDate.Date <= Month.StartDate.Date AndAlso y.EndDate.Date >= Month.StartDate.Date)
                If year IsNot Nothing Then reportMonth = If(ParticipationMonth.GetInRange(year.StartDate, year.EndDate).OrderBy(Function(m) m.StartDate).LastOrDefault(), Month)
            End If
            Dim data = GenerateReport(StateAgencyID, reportMonth)
            Dim app = ExcelReport.StartExcelWithNewWorkbook()
            If app Is Nothing Then Return Nothing
            Dim position = 0
            For Each table As DataTable In data.Tables
                position += 1
                Dim ws = ExcelReport.Sheet(app, position, table.TableName)
                For c = 0 To table.Columns.Count - 1
                    ExcelReport.SetCell(ws, 1, c + 1, table.Columns(c).ColumnName)
                Next
                For r = 0 To table.Rows.Count - 1
                    For c = 0 To table.Columns.Count - 1
                        If Not IsDBNull(table.Rows(r)(c)) Then ExcelReport.SetCell(ws, r + 2, c + 1, table.Rows(r)(c))
                    Next
                Next
            Next
            If IncludeAddendum Then
                Dim year = FiscalYear.GetFederal().FirstOrDefault(Function(y) y.StartDate.Date <= Month.StartDate.Date AndAlso y.EndDate.Date >= Month.StartDate.Date)
                Dim ws = ExcelReport.Sheet(app, position + 1, "Addendum")
                ExcelReport.SetCell(ws, 1, 1, "Local agency")
                ExcelReport.SetCell(ws, 1, 2, "NSA cost")
                Dim row = 1
                For Each agency In LocalAgency.GetLocalAgenciesByStateAgencyID(StateAgencyID)
                    row += 1
                    ExcelReport.SetCell(ws, row, 1, agency.DisplayName)
                    ExcelReport.SetCell(ws, row, 2, If(year Is Nothing, 0D, LocalAgency.GetNSACostForLocalAgencies(False, year, 13, True, agency.ID).Sum(Function(c) c.Item3)))
                Next
            End If
            Return app
        End Function

        ''' <summary>Uploads FNS-798 report files that were edited outside the system.</summary>
        Public NotInheritable Class Report798

            Private Sub New()
            End Sub

            ''' <summary>
            ''' Stores the file as the content of the saved FNS-798 report of that file name (the latest
            ''' one), marked imported; returns the message telling how it went.
            ''' </summary>
            Public Shared Function Upload798Report(FilePath As String) As String
                Dim extension = IO.Path.GetExtension(FilePath).ToLowerInvariant()
                If extension <> ".xls" AndAlso extension <> ".xlsx" Then Return "File must have .xls or .xlsx extension"
                Dim report = DataServicesFactory.GetFinanceDataService().GetFNS798ReportsByFileName(IO.Path.GetFileName(FilePath)).OrderBy(Function(r) r.GeneratedDate).LastOrDefault()
                If report Is Nothing Then Return "File import failed. No FNS-798 report named " & IO.Path.GetFileName(FilePath) & " is saved."
                report.IsImported = True
                report.Save(IO.File.ReadAllBytes(FilePath))
                Return "File was imported successfully."
            End Function
        End Class
    End Class

End Namespace
