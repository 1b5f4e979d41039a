' Printer typefaces keyed by fixed numeric identifiers that are not sequential, so each member
' must keep its explicit value. Each member's string label equals its name.
#Region "PrinterFont Identifiers Enumeration"
Public Enum PrinterFont
    <EnumExtensions.StringValueAttribute("LinePrinter")> LinePrinter = 0
    <EnumExtensions.StringValueAttribute("Helvetica")> Helvetica = 4
    <EnumExtensions.StringValueAttribute("Gothic")> Gothic = 6
    <EnumExtensions.StringValueAttribute("Script")> Script = 7
    <EnumExtensions.StringValueAttribute("Prestige")> Prestige = 8
    <EnumExtensions.StringValueAttribute("Courier")> Courier = 4099
    <EnumExtensions.StringValueAttribute("Times")> Times = 4101
    <EnumExtensions.StringValueAttribute("Univers")> Univers = 4148
    <EnumExtensions.StringValueAttribute("Arial")> Arial = 16602
End Enum
#End Region
