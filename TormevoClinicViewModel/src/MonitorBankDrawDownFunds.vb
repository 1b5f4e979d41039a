' Two view models that differ only in the transfer type they pass: each builds a
' MonitorBankDrawDownFunds model when constructed, Wic here and FarmersMarket below, and exposes
' it through a settable property.
Imports Tormevo.Model

Public Class MonitorBankDrawDownFundsWIC
    Inherits ViewModelBase

    Public Sub New()
        MyBase.New()
        MonitorBankDrawDownFunds = New MonitorBankDrawDownFunds(MonitorBankDrawDownFunds.BankTransferTypeEnum.Wic)
    End Sub

    Public Property MonitorBankDrawDownFunds As MonitorBankDrawDownFunds

End Class

Public Class MonitorBankDrawDownFundsFM
    Inherits ViewModelBase

    Public Sub New()
        MyBase.New()
        MonitorBankDrawDownFunds = New MonitorBankDrawDownFunds(MonitorBankDrawDownFunds.BankTransferTypeEnum.FarmersMarket)
    End Sub

    Public Property MonitorBankDrawDownFunds As MonitorBankDrawDownFunds

End Class
