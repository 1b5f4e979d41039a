Public Enum AddressType As Byte
    ''' <summary>
    ''' Unknown is 0, so a new or unset address type reads as Unknown.
    ''' </summary>
    Unknown = 0
    Physical
    Mailing
    ' No particular kind (a vendor representative's address): the same as Unknown.
    None = Unknown
    Administrative
    Residential
End Enum
