''' <summary>
''' Search kinds are stored in a byte and numbered 0 to 10 in the order declared, so inserting a
''' member shifts every later value. Its ScheduledStaffEventSearch is 10, while the member of the
''' same name in StaffEventMasterCalendarSearchType is 1.
''' </summary>
Public Enum ClinicMasterCalendarSearchType As Byte
    DefaultAppointment = 0
    AppointmentsAvailability
    NutritionalEducationClassAvailability
    ScheduledAppointment
    NutrionEducationClassOnly
    NutrionEducationClassAndStaffEvent
    StaffEventOnly
    AppointmentAndNutritionEducationClass
    AppointmentAndStaffEvent
    AppointmentAndNutritionEducationClassAndStaffEvent
    ScheduledStaffEventSearch
End Enum
