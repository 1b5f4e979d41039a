''' <summary>
''' Six label kinds numbered 1 to 6, and zero has no member.
''' </summary>
Public Enum LabelType
    ShippingLabel = 1
    AddressLabel
    ReturnLabel
    Diskette
    BusinessCard
    NameTag
End Enum
