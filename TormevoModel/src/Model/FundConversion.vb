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
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property StateAgencyID As Integer

    End Class

End Namespace
