''' <summary>
''' Search kinds are stored in a byte, with the default search as 0 and the scheduled search as 1.
''' </summary>
Public Enum StaffEventMasterCalendarSearchType As Byte
    DefaultStaffEventSearch = 0
    ScheduledStaffEventSearch = 1
End Enum
