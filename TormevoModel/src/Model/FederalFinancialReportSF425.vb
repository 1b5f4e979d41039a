Imports Excel = Microsoft.Office.Interop.Excel

Namespace Tormevo.Model
    ''' <summary>
    ''' The Federal Financial Report (SF-425) of a state agency's fund for a federal fiscal year, and its
    ''' attachment SF-425A (one line per grant) when more than one grant funds it: the figures come from
    ''' the saved grants, expenditures, obligations and program income; the report is built as an Excel
    ''' workbook and the saved files are kept with the report record.
    ''' </summary>
    Public Class FederalFinancialReportSF425
        Inherits ModelBase

        ''' <summary>The report types of the screen: 1 quarterly, 2 semi-annual, 3 annual, 4 final.</summary>
        Public Enum ReportTypeEnum
            Quarterly = 1
            SemiAnnual = 2
            Annual = 3
            Final = 4
        End Enum

        Public Property StateAgencyID As Integer
        Public Property FundID As Integer
        Public Property FiscalYearID As Integer
        Public Property ReportTypeID As Integer

        ''' <summary>The last day of the reporting period (the fiscal year's end for a final report).</summary>
        Public Property ReportingPeriodEndDate As Date

        ''' <summary>The first day of the reporting period: the fiscal year's start.</summary>
        Public Property ReportingPeriodStartDate As Date

        ''' <summary>The grants of the state agency with an allocation to the fund in the fiscal year.</summary>
        Public Property GrantsInfo As List(Of Grant)

        ''' <summary>10d: the federal funds authorized (the grants' allocations to the fund for the fiscal year).</summary>
        Public Property TotalFederalFundsAuthorized As Decimal

        ''' <summary>10e: the federal share of expenditures (the fund's spending in the period).</summary>
        Public Property FederalShareOfExpenditures As Decimal

        ''' <summary>10f: the federal share of unliquidated obligations (the fund's encumbrances in the period).</summary>
        Public Property FederalShareOfUnliquidatedObligations As Decimal

        ''' <summary>10l: the program income earned (vendor collections of the fiscal year).</summary>
        Public Property ProgramIncome As Decimal

        Public Sub New()
        End Sub

        ''' <summary>Reads the report's grants and figures; a ReportingPeriodEndDate of Date.MinValue (a final report) reports the whole fiscal year.</summary>
        Public Sub New(StateAgencyID As Integer, FundID As Integer, FiscalYear As FiscalYear, ReportTypeID As Integer, ReportingPeriodEndDate As Date)
            Me.StateAgencyID = StateAgencyID
            Me.FundID = FundID
            Me.FiscalYearID = FiscalYear.ID
            Me.ReportTypeID = ReportTypeID
            Me.ReportingPeriodStartDate = FiscalYear.StartDate.Date
            Me.ReportingPeriodEndDate = If(ReportingPeriodEndDate = Date.MinValue, FiscalYear.EndDate.Date, ReportingPeriodEndDate.Date)
            GrantsInfo = New List(Of Grant)
            For Each grantYear In {FiscalYear.StartDate.Year, FiscalYear.EndDate.Year}.Distinct()
                For Each g In Grant.GetAllGrants(0, grantYear)
                    If g.StateAgencyID = StateAgencyID AndAlso Not GrantsInfo.Any(Function(x) x.ID = g.ID) AndAlso
                       g.GrantAllocations IsNot Nothing AndAlso g.GrantAllocations.Any(Function(a) a.FundID = FundID AndAlso a.FiscalYearID = FiscalYear.ID) Then
                        GrantsInfo.Add(g)
                    End If
                Next
            Next
            TotalFederalFundsAuthorized = GrantsInfo.Sum(Function(g) AuthorizedAmount(g))
            FederalShareOfExpenditures = StateAccountingTransaction.GetSpendingByStateAgencyAndFund(StateAgencyID, FundID, Me.ReportingPeriodStartDate, Me.ReportingPeriodEndDate)
            FederalShareOfUnliquidatedObligations = StateAccountingPreTransaction.GetEncumbrancesByStateAgency(StateAgencyID, FundID, Me.ReportingPeriodStartDate, Me.ReportingPeriodEndDate)
            ProgramIncome = StateAccountingPreTransaction.GetVendorCollections(StateAgencyID, FiscalYear.ID)
        End Sub

        ''' <summary>True when one grant funds the report (no SF-425A attachment is needed).</summary>
        Public ReadOnly Property IsSingleAwardReport As Boolean
            Get
                Return GrantsInfo IsNot Nothing AndAlso GrantsInfo.Count = 1
            End Get
        End Property

        ''' <summary>10g: the total federal share (expenditures and unliquidated obligations).</summary>
        Public ReadOnly Property TotalFederalShare As Decimal
            Get
                Return FederalShareOfExpenditures + FederalShareOfUnliquidatedObligations
            End Get
        End Property

        ''' <summary>10h: the unobligated balance of federal funds (authorized less the total federal share).</summary>
        Public ReadOnly Property UnobligatedBalance As Decimal
            Get
                Return TotalFederalFundsAuthorized - TotalFederalShare
            End Get
        End Property

        ''' <summary>The grant's allocations to the report's fund for its fiscal year.</summary>
        Public Function AuthorizedAmount(Grant As Grant) As Decimal
            Return Grant.GrantAllocations.Where(Function(a) a.FundID = FundID AndAlso a.FiscalYearID = FiscalYearID).Sum(Function(a) a.AllocationAmount.GetValueOrDefault())
        End Function

        ''' <summary>The SF-425 workbook in a new Excel instance (the caller saves it and quits); Nothing where Excel is not installed.</summary>
        Public Function GenerateReport() As Excel.Application
            Dim app = ExcelReport.StartExcelWithNewWorkbook()
            If app Is Nothing Then Return Nothing
            Dim ws = ExcelReport.Sheet(app, 1, "SF-425")
            Dim row = 1
            ExcelReport.SetCell(ws, row, 1, "FEDERAL FINANCIAL REPORT (SF-425)")
            For Each line In {
                Tuple.Create(Of String, Object)("2. Federal grant number(s)", String.Join(", ", GrantsInfo.Select(Function(g) g.GrantReferenceNumber))),
                Tuple.Create(Of String, Object)("6. Report type", [Enum].GetName(GetType(ReportTypeEnum), ReportTypeID)),
                Tuple.Create(Of String, Object)("8. Project/grant period from", GrantsInfo.Select(Function(g) g.GrantStartDate).DefaultIfEmpty(ReportingPeriodStartDate).Min().ToShortDateString()),
                Tuple.Create(Of String, Object)("8. Project/grant period to", GrantsInfo.Select(Function(g) g.GrantEndDate).DefaultIfEmpty(ReportingPeriodEndDate).Max().ToShortDateString()),
                Tuple.Create(Of String, Object)("9. Reporting period end date", ReportingPeriodEndDate.ToShortDateString()),
                Tuple.Create(Of String, Object)("10d. Total Federal funds authorized", TotalFederalFundsAuthorized),
                Tuple.Create(Of String, Object)("10e. Federal share of expenditures", FederalShareOfExpenditures),
                Tuple.Create(Of String, Object)("10f. Federal share of unliquidated obligations", FederalShareOfUnliquidatedObligations),
                Tuple.Create(Of String, Object)("10g. Total Federal share", TotalFederalShare),
                Tuple.Create(Of String, Object)("10h. Unobligated balance of Federal funds", UnobligatedBalance),
                Tuple.Create(Of String, Object)("10l. Total Federal program income earned", ProgramIncome)}
                row += 1
                ExcelReport.SetCell(ws, row, 1, line.Item1)
                ExcelReport.SetCell(ws, row, 2, line.Item2)
            Next
            Return app
        End Function

        ''' <summary>The SF-425A attachment workbook (one line per grant) in a new Excel instance; Nothing where Excel is not installed.</summary>
        Public Function GenerateFFRAttachmentReport() As Excel.Application
            Dim app = ExcelReport.StartExcelWithNewWorkbook()
            If app Is Nothing Then Return Nothing
            Dim ws = ExcelReport.Sheet(app, 1, "SF-425A")
            ExcelReport.SetCell(ws, 1, 1, "FEDERAL FINANCIAL REPORT ATTACHMENT (SF-425A)")
            Dim headers = {"Federal grant number", "Grant title", "Grant period from", "Grant period to", "Federal funds authorized"}
            For i = 0 To headers.Length - 1
                ExcelReport.SetCell(ws, 2, i + 1, headers(i))
            Next
            Dim row = 2
            For Each g In GrantsInfo
                row += 1
                ExcelReport.SetCell(ws, row, 1, g.GrantReferenceNumber)
                ExcelReport.SetCell(ws, row, 2, g.GrantTitle)
                ExcelReport.SetCell(ws, row, 3, g.GrantStartDate.ToShortDateString())
                ExcelReport.SetCell(ws, row, 4, g.GrantEndDate.ToShortDateString())
                ExcelReport.SetCell(ws, row, 5, AuthorizedAmount(g))
            Next
            ExcelReport.SetCell(ws, row + 1, 1, "Total")
            ExcelReport.SetCell(ws, row + 1, 5, TotalFederalFundsAuthorized)
            Return app
        End Function

        ''' <summary>Saves the report record with the content of its file (the SF-425A attachment's when IsAttachment); a new record takes its ID.</summary>
        Public Sub Save(Content As Byte(), IsAttachment As Boolean)
            ID = DataServicesFactory.GetFinanceDataService().SaveFederalFinancialReportSF425(Me, Content, IsAttachment)
        End Sub
    End Class
End Namespace
