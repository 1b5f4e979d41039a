' Event kinds are numbered 1 to 4, and each carries a StringEnumValue label. Meeting's label is
' Staff Event, so its text differs from its name.
Imports Tormevo.Framework.Attributes

Public Enum CalendarEventType As Integer
    <StringEnumValue("Appointment")> CalendarAppointment = 1
    <StringEnumValue("Nutrition Education Class")> CalendarClass = 2
    <StringEnumValue("Staff Event")> Meeting = 3
    <StringEnumValue("Family Appointment")> FamilyAppointment = 4
End Enum
