''' <summary>
''' One bank draw down transfer: starting balance, estimated, requested and transferred amounts.
''' </summary>
Public Class BankTransferVM
    Inherits ViewModelBase

    Public Property BankTransferDate As Date
    Public Property StartingBalanceAmount As Decimal
    Public Property EstimatedAmount As Decimal
    Public Property RequestedAmount As Decimal?
    Public Property TransferredAmount As Decimal?
    Public Property AdjustedBalanceAmount As Decimal?
    Public Property Comments As String
End Class
