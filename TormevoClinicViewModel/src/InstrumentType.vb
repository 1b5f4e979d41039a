#Region "InstrumentType Enumeration"
''' <summary>
''' The StringValue text, not the member name, is the stored code. Members have implicit values
''' 0 to 6, so inserting one shifts every later value.
''' </summary>
Public Enum InstrumentType
    <EnumExtensions.StringValueAttribute("WICFI")> FoodInstrument              ' WICFI
    <EnumExtensions.StringValueAttribute("CVVFI")> CashValueVoucher            ' CVVFI
    <EnumExtensions.StringValueAttribute("MFI")> ManualFoodInstrument          ' MFI
    <EnumExtensions.StringValueAttribute("MCVV")> ManualCashValueVoucher       ' MCVV
    <EnumExtensions.StringValueAttribute("FMFI")> FarmersMarket                ' FMFI
    <EnumExtensions.StringValueAttribute("FPFI")> ForcePay                     ' FPFI
    <EnumExtensions.StringValueAttribute("Unknown")> Unknown                   ' Unknown - new
    ' Check-printing names for the members above (same values, so nothing shifts), with the same labels: a value's
    ' name (ToString) may be either member's, and GetStringValue reads the label of the member it names.
    <EnumExtensions.StringValueAttribute("WICFI")> FoodCheck = FoodInstrument
    <EnumExtensions.StringValueAttribute("MFI")> ManualFoodCheck = ManualFoodInstrument
    <EnumExtensions.StringValueAttribute("MCVV")> MnlCashValueVoucher = ManualCashValueVoucher
End Enum
#End Region
