''' <summary>
''' The breast pump product of a breast pump issuance item.
''' </summary>
Public Class BreastPumpIssuanceProductVM
    Inherits ViewModelBase
End Class
