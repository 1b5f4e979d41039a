''' <summary>
''' Search kinds are stored in a byte and numbered 0 to 2, with the default search first.
''' </summary>
Public Enum VendorTrainingMasterCalendarSearchType As Byte
    DefaultVendorTrainingEventSearch = 0
    ScheduledVendorTrainingEventSearch
    ScheduledStaffTrainingEventSearch
End Enum
