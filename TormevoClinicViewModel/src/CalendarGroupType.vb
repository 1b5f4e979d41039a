''' <summary>
''' Group kinds are stored as bytes, with zero meaning Undefined and 1 to 5 named.
''' </summary>
Public Enum CalendarGroupType As Byte
    Undefined = 0
    Clinic = 1
    Vendor = 2
    StaffTraining = 3
    LocalAgency = 4
    StateAgency = 5
End Enum
