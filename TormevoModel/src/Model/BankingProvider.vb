Namespace Tormevo.Model

    ''' <summary>
    ''' Who settles food instrument redemptions (SystemConfiguration.BankingProvider).
    ''' </summary>
    Public Enum BankingProvider
        Tormevo = 1
    End Enum

End Namespace
