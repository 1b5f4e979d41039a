''' <summary>
''' Paper sizes start at 2, with Letter as 2 and Legal as 3, and each carries an EnumExtensions
''' string.
''' </summary>
Public Enum PrinterPaperSize
    <EnumExtensions.StringValue("Letter")> Letter = 2
    <EnumExtensions.StringValue("Legal")> Legal
End Enum
