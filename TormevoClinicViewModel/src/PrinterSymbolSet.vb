''' <summary>
''' Symbol sets numbered 0 to 3, and each is paired with a short string code.
''' </summary>
Public Enum PrinterSymbolSet
    <EnumExtensions.StringValue("8U")> HPRoman8
    <EnumExtensions.StringValue("0U")> ASCII
    <EnumExtensions.StringValue("0N")> ISO88591Latin1
    <EnumExtensions.StringValue("19U")> WindowsANSI
End Enum
