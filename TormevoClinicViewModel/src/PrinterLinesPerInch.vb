Public Enum PrinterLinesPerInch
    <EnumExtensions.StringValue("1")> One = 1
    <EnumExtensions.StringValue("2")> Two
    <EnumExtensions.StringValue("3")> Three
    <EnumExtensions.StringValue("4")> Four
    ''' <summary>
    ''' Six and Eight are set explicitly so that their values equal their line counts.
    ''' </summary>
    <EnumExtensions.StringValue("6")> Six = 6
    <EnumExtensions.StringValue("8")> Eight = 8
    'This is being set to 0 since invalid value causes a crash
    <EnumExtensions.StringValue("12")> Twelve = 0
End Enum
