''' <summary>
''' Roles are stored in a byte, with zero as Unknown, then two parent or guardian slots and then
''' CareTaker.
''' </summary>
Public Enum ParentGuardianCareTakerType As Byte
    Unknown = 0
    ParentGuardian1
    ParentGuardian2
    CareTaker
End Enum
