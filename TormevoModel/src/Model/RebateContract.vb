Namespace Tormevo.Model
    ''' <summary>
    ''' Rebate Contract record, as the view models read it.
    ''' </summary>
    Public Class RebateContract
        Inherits ModelBase

        Public Property RebateContractDetails As List(Of RebateContractDetail)
        Public Property ContractStartDate As Date
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property ContractId As String
        Public Property CommentThreadID As Integer?
        Public Property Description As String
        Public Property ContractEndDate As Date
        Public Property AccountNumber As String
        Public Property FormulaSupplier As FormulaSupplier
        Public Property FormulaSupplierID As Integer
    End Class
End Namespace
