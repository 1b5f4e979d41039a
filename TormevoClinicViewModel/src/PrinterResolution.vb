''' <summary>
''' Resolutions whose numeric values equal their dots per inch and whose string values match, from
''' 75 to 600.
''' </summary>
Public Enum PrinterResolution
    <EnumExtensions.StringValue("75")> SeventyFiveDpi = 75
    <EnumExtensions.StringValue("150")> OneHundredFiftyDpi = 150
    <EnumExtensions.StringValue("300")> ThreeHundredDpi = 300
    <EnumExtensions.StringValue("600")> SixHundredDpi = 600
End Enum
