''' <summary>
''' One bank draw down transfer: starting balance, estimated, requested and transferred amounts.
''' </summary>
Public Class BankTransferVM
    Inherits ViewModelBase
End Class
