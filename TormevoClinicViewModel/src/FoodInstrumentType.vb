''' <summary>
''' Five instrument kinds numbered 0 to 4, with WICFoodInstrument as zero and the default.
''' </summary>
Public Enum FoodInstrumentType
    WICFoodInstrument
    FarmersMarketFoodInstrument
    CashValueVoucher
    ForcePay
    ForcePayManualEntry
End Enum
