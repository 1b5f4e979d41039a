Namespace Tormevo.Model

    ''' <summary>
    ''' Fund year end close record, as the view models read it.
    ''' </summary>
    Public Class FundYearEndClose
        Inherits ModelBase

        Public Property CommentThreadID As Integer?
        Public Property FiscalYearID As Integer
        Public Property FundID As Integer
        Public Property IsYearReopen As Boolean?
        Public Property YearClosedByAppUserID As Integer
        Public Property YearClosedOnDateTime As Date
        Public Property YearReopenByAppUserID As Integer
        Public Property YearReopenOnDateTime As Date


        ''' <summary>Every fund's closed (or reopened) fiscal years.</summary>
        Public Shared Function GetFundYearsEndClose() As List(Of FundYearEndClose)
            Return DataServicesFactory.GetFinanceDataService().GetFundYearsEndClose(Nothing)
        End Function

        Public Shared Function GetFundYearsEndCloseByFundID(FundID As Integer) As List(Of FundYearEndClose)
            Return DataServicesFactory.GetFinanceDataService().GetFundYearsEndClose(FundID)
        End Function

        ''' <summary>Saves the closing (or reopening); a new one takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetFinanceDataService().SaveFundYearEndClose(Me)
        End Sub
    End Class

End Namespace
