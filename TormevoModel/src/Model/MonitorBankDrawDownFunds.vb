Namespace Tormevo.Model
    ''' <summary>
    ''' Bank draw-down funds monitored for one kind of bank transfer (WIC or farmers' market).
    ''' </summary>
    Public Class MonitorBankDrawDownFunds
        Public Enum BankTransferTypeEnum
            Wic
            FarmersMarket
        End Enum

        Public Sub New(ByVal BankTransferType As BankTransferTypeEnum)
            Me.BankTransferType = BankTransferType
        End Sub

        Public ReadOnly Property BankTransferType As BankTransferTypeEnum
    End Class
End Namespace
