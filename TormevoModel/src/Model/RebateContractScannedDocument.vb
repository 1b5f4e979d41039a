Namespace Tormevo.Model
    ''' <summary>
    ''' A document scanned for a rebate contract.
    ''' </summary>
    Public Class RebateContractScannedDocument
        Inherits ScannedDocument

        Public Property RebateContractID As Integer
    End Class
End Namespace
