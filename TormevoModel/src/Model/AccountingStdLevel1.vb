Namespace Tormevo.Model

    ''' <summary>
    ''' The level-1 accounting standards pre-transactions are kept under: the state agency's (ACF)
    ''' and the local agencies' (LCA), as StateAccountingPreTransaction.GetTransactionsByDate takes them.
    ''' </summary>
    Public Enum AccountingStdLevel1
        ACF = 0
        LCA = 1
    End Enum

End Namespace
