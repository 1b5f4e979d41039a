''' <summary>
''' Form identifiers with fixed explicit numbers, and the members are not listed in numeric order.
''' </summary>
Public Enum FlashFormIDEnum
    CVV1Check = 11101
    CVV2Checks = 11102
    CVV3Checks = 11103
    FI1Check = 11021
    FI2Checks = 11022
    FI3Checks = 11023
    FarmersMarket = 11013
End Enum
