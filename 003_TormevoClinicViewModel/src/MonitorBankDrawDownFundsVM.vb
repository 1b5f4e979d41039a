''' <summary>
''' Screen that monitors the draw down of bank funds for WIC or for farmers market transfers.
''' </summary>
Public Class MonitorBankDrawDownFunds
    Inherits ViewModelBase

    Public Enum BankTransferTypeEnum
        Wic = 1
        FarmersMarket = 2
    End Enum

    Private m_BankTransferType As BankTransferTypeEnum

    Public Sub New(ByVal BankTransferType As BankTransferTypeEnum)
        m_BankTransferType = BankTransferType
    End Sub

    Public ReadOnly Property BankTransferType As BankTransferTypeEnum
        Get
            Return m_BankTransferType
        End Get
    End Property
End Class
