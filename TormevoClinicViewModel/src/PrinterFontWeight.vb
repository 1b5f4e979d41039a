' Stroke weights as signed values, with Medium at zero, lighter weights negative and heavier
' weights positive.
#Region "PrinterFont Weight Enumeration"
Public Enum PrinterFontWeight
    <EnumExtensions.StringValueAttribute("Thin")> Thin = -5
    <EnumExtensions.StringValueAttribute("Light")> Light = -3
    <EnumExtensions.StringValueAttribute("Medium")> Medium = 0
    <EnumExtensions.StringValueAttribute("Bold")> Bold = 3
    <EnumExtensions.StringValueAttribute("Black")> Black = 5
End Enum
#End Region
