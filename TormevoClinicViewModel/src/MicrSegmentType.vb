' Segments of a MICR line, where each string label equals its member name.
#Region "MicrSegmentType Enumeration"
Public Enum MicrSegmentType
    <EnumExtensions.StringValueAttribute("SerialNumber")> SerialNumber
    <EnumExtensions.StringValueAttribute("AccountNumber")> AccountNumber
    <EnumExtensions.StringValueAttribute("RoutingNumber")> RoutingNumber
End Enum
#End Region
