''' <summary>
''' Slot actions are stored in a byte with explicit values 0 to 3, and NormalSlot is the default.
''' </summary>
Public Enum MasterCalendarSlotUpdateAction As Byte
    NormalSlot = 0
    OpenAccessSlot = 1
    Blocked = 2
    UnBlocked = 3
End Enum
