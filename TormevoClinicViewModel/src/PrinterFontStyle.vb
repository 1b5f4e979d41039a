' Printer font styles with fixed numeric values and labels that match their names.
#Region "PrinterFont Style Enumeration"
Public Enum PrinterFontStyle
    <EnumExtensions.StringValueAttribute("Upright")> Upright = 0
    <EnumExtensions.StringValueAttribute("Italic")> Italic = 1
    <EnumExtensions.StringValueAttribute("Condensed")> Condensed = 4
    ''' <summary>
    ''' This value equals Condensed plus Italic (4 + 1).
    ''' </summary>
    <EnumExtensions.StringValueAttribute("CondensedItalic")> CondensedItalic = 5
    <EnumExtensions.StringValueAttribute("CompressedExtraCondensed")> CompressedExtraCondensed = 8
    <EnumExtensions.StringValueAttribute("Expanded")> Expanded = 24
    <EnumExtensions.StringValueAttribute("Outline")> Outline = 32
    <EnumExtensions.StringValueAttribute("Inline")> Inline = 64
    <EnumExtensions.StringValueAttribute("Shadowed")> Shadowed = 128
    ''' <summary>
    ''' This value equals Outline plus Shadowed (32 + 128), so these styles combine as bits.
    ''' </summary>
    <EnumExtensions.StringValueAttribute("OutlineShadowed")> OutlineShadowed = 160
End Enum
#End Region
