''' <summary>
''' Contact kinds are stored in a byte and numbered 1 to 3 from Participant, and zero has no name.
''' </summary>
Public Enum CalendarContactType As Byte
    Participant = 1
    WICStaff
    Other
End Enum
