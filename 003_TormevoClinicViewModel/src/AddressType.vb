Public Enum AddressType As Byte
    ''' <summary>
    ''' Unknown is 0, so a new or unset address type reads as Unknown.
    ''' </summary>
    Unknown = 0
    Physical
    Mailing
End Enum
