Namespace Tormevo.Model

    ''' <summary>
    ''' The purchases a rebate invoice is made of: for each product of the supplier's rebate
    ''' contract, the formula cans redeemed in the invoice's period and the rebate they earn.
    ''' </summary>
    Partial Public Class RebateInvoiceDetail

        ''' <summary>The purchase details stored with that rebate invoice.</summary>
        Public Shared Function GetAlreadySavedRebateInvoicePurchaseDetails(RebateInvoiceID As Integer) As List(Of RebateInvoicePurchaseDetail)
            Return DataServicesFactory.GetFinanceDataService().GetRebateInvoicePurchaseDetails(RebateInvoiceID)
        End Function

        ''' <summary>
        ''' The purchase details of the supplier's contract for the redemptions after
        ''' LastInvoiceDate (all earlier ones when Nothing) up to LastRedemptionDate: EBT
        ''' redemptions for an EBT invoice, paid food instruments otherwise.
        ''' </summary>
        Public Shared Function GetRebateInvoicePurchaseDetails(LastInvoiceDate As Date?, LastRedemptionDate As Date, FormulaSupplierID As Integer, IsEBT As Boolean, ContractId As String) As List(Of RebateInvoicePurchaseDetail)
            Return DataServicesFactory.GetFinanceDataService().CalculateRebateInvoicePurchaseDetails(LastInvoiceDate, LastRedemptionDate, FormulaSupplierID, IsEBT, ContractId)
        End Function

        ''' <summary>
        ''' The detail file of a rebate invoice as text (one line per product: UPC, subcategory,
        ''' cans, rebate per can and rebate, then the total): of the saved invoice's stored purchase
        ''' details when InvoiceID is not 0, else of the purchases of the period. False, with the
        ''' reason in ErrorDescription, when there is nothing to invoice. ProcessAsEBTRebateInvoice
        ''' comes back True when the file is of EBT redemptions.
        ''' </summary>
        Public Shared Function GenerateRebateInvoiceDetailFile(LastInvoiceDate As Date?, LastRedemptionDate As Date, IsEBT As Boolean, FormulaSupplierID As Integer, ContractId As String, InvoiceID As Integer,
                                                               ByRef DetailData As String, ByRef ErrorDescription As String, ByRef ProcessAsEBTRebateInvoice As Boolean) As Boolean
            Dim _Details = If(InvoiceID <> 0, GetAlreadySavedRebateInvoicePurchaseDetails(InvoiceID), GetRebateInvoicePurchaseDetails(LastInvoiceDate, LastRedemptionDate, FormulaSupplierID, IsEBT, ContractId))
            If _Details Is Nothing OrElse _Details.Count = 0 Then
                ErrorDescription = "No purchases to invoice for contract " & ContractId & " through " & LastRedemptionDate.ToShortDateString() & "."
                Return False
            End If
            Dim _Text As New Text.StringBuilder()
            _Text.AppendLine(String.Join(vbTab, "UPC", "Subcategory", "Cans", "Rebate per can", "Rebate"))
            For Each _Detail In _Details
                _Text.AppendLine(String.Join(vbTab, _Detail.UPCDescription, _Detail.FoodSubcategoryDescription, _Detail.FormulaCans.GetValueOrDefault().ToString("0.##"),
                                             _Detail.RebateAmount.ToString("0.00"), (_Detail.FormulaCans.GetValueOrDefault() * _Detail.RebateAmount).ToString("0.00")))
            Next
            _Text.AppendLine("Total" & vbTab & _Details.Sum(Function(_D) _D.FormulaCans.GetValueOrDefault() * _D.RebateAmount).ToString("0.00"))
            DetailData = _Text.ToString()
            ProcessAsEBTRebateInvoice = IsEBT
            Return True
        End Function

    End Class

    ''' <summary>One product of a rebate invoice: the contract's rebate for it and the cans redeemed.</summary>
    Public Class RebateInvoicePurchaseDetail
        Inherits ModelBase

        Public Property RebateInvoiceID As Integer
        Public Property UPCID As Integer
        Public Property UPCDescription As String
        Public Property FoodSubcategoryID As Integer
        Public Property FoodSubcategoryDescription As String
        Public Property CategoryDescription As String
        Public Property UoMDescription As String
        Public Property EffectiveDate As Date
        Public Property RebateAmount As Decimal
        Public Property FormulaCans As Decimal?
        Public Property AlgorithmID As Integer?

    End Class

End Namespace
