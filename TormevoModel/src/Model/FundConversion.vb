Namespace Tormevo.Model

    ''' <summary>
    ''' Fund conversion record, as the view models read it.
    ''' </summary>
    Public Class FundConversion
        Inherits ModelBase

        Public Property AllowableConversion As String
        Public Property CommentThreadID As Integer
        Public Property ConversionAppUserID As Integer
        Public Property ConversionDate As Date
        Public Property FNSApproved As Object
        Public Property FiscalYearID As Integer
        Public Property FromStateAccountingTransactionID As Integer
        Public Property FundConversionTypeID As Integer
        Public Property ScannedDocuments As List(Of FundConversionToScannedDocument)
        Public Property StateAgencyID As Integer

        Public Property ToStateAccountingTransactionID As Integer
        ''' <summary>The transaction that moved the converted amount into the target fund.</summary>
        Public Property ToStateAccountingTransaction As StateAccountingTransaction

        Public Shared Function GetFundConversionByID(ID As Integer) As FundConversion
            Return DataServicesFactory.GetFinanceDataService().GetFundConversionByID(ID)
        End Function

        Public Shared Function GetFundConversionByFiscalYearAndStateAgency(FiscalYearID As Integer, StateAgencyID As Integer) As List(Of FundConversion)
            Return DataServicesFactory.GetFinanceDataService().GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID, StateAgencyID)
        End Function

        ''' <summary>Saves the conversion; a new one takes its ID.</summary>
        Public Sub save()
            ID = DataServicesFactory.GetFinanceDataService().SaveFundConversion(Me)
        End Sub

        ''' <summary>The average grant per participant (AGP) a type II conversion of the state agency works with for the fiscal year.</summary>
        Public Shared Function CalculateAGPForTYPEIIConversion(FiscalYear As FiscalYear, StateAgencyID As Integer) As Decimal
            Return DataServicesFactory.GetFinanceDataService().CalculateAGPForTypeIIConversion(FiscalYear.ID, StateAgencyID)
        End Function
    End Class

End Namespace
