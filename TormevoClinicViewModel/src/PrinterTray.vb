''' <summary>
''' Trays have explicit values given out of order. EnvelopeFeeder follows PaperDeck's 5 and so is 6,
''' while 0 and 3 are unused.
''' </summary>
Public Enum PrinterTray
    <EnumExtensions.StringValue("Tray1Upper")> Tray1Upper = 1
    <EnumExtensions.StringValue("Tray2Lower")> Tray2Lower = 4
    <EnumExtensions.StringValue("ManualFeed")> ManualFeed = 2
    <EnumExtensions.StringValue("PaperDeck")> PaperDeck = 5
    <EnumExtensions.StringValue("EnvelopeFeeder")> EnvelopeFeeder
End Enum
