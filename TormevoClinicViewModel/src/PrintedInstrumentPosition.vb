' Top, middle or bottom position of a printed instrument, or Unknown.
#Region "PrintedInstrumentPosition Enumeration"
Public Enum PrintedInstrumentPosition
    Top = 1
    Middle = 2
    Bottom = 3
    Unknown = 4
End Enum
#End Region
