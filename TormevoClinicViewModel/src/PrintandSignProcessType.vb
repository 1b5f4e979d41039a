''' <summary>
''' Print and Sign process type
''' </summary>
Public Enum PrintandSignProcessType
    ''' <summary>
    ''' Values are implicit from 0 in declaration order; members are distinct cases, not
    ''' combinable flags.
    ''' </summary>
    WICFoodInstruments
    FarmersMarketFoodInstruments
    ReturnFormula
    CertificationSignature
    DelayedSignatures
    EBTFoodBenefitsIssuance
    DelayedSignaturesFarmersMarket
    FarmersMarketEBTFoodInstruments
End Enum
