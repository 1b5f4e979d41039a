' View modes are numbered from zero and carry StringEnumValue labels, and DataGrid's label is
' List.
Imports Tormevo.Framework.Attributes

Public Enum CalendarViewMode As Integer
    <StringEnumValue("Day")> Day
    <StringEnumValue("Week")> Week
    <StringEnumValue("Month")> Month
    <StringEnumValue("List")> DataGrid
End Enum
