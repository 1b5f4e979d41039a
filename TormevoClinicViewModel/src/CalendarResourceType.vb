''' <summary>
''' Resource kinds are stored in a byte, with zero as Undefined and Staff, Asset and Location as 1
''' to 3.
''' </summary>
Public Enum CalendarResourceType As Byte
    Undefined = 0
    Staff = 1
    Asset = 2
    Location = 3
End Enum
