''' <summary>
''' Two raster start options, 0 and 1, whose string values repeat their names.
''' </summary>
Public Enum PrinterRasterStartLocation
    <EnumExtensions.StringValue("LeftGraphicsMargin")> LeftGraphicsMargin
    <EnumExtensions.StringValue("CurrentCursor")> CurrentCursor
End Enum
