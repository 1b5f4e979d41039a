''' <summary>
''' How a template is applied to the calendar: every day or every Nth day, chosen dates of every
''' or of chosen months, chosen days of chosen weeks, and so on. The value is the ID saved with the
''' apply options (ApplyOptionsData); the pairs of names (for example EveryDay and OnSpecifiedDay)
''' are the same option as the history screen and the option classes name it.
''' </summary>
Public Enum ApplyOption

    <Framework.Attributes.StringEnumValue("Every Day")> EveryDay = 1
    <Framework.Attributes.StringEnumValue("Every Day")> OnSpecifiedDay = 1
    <Framework.Attributes.StringEnumValue("Every Number Of Days")> NumberOfDays = 2
    <Framework.Attributes.StringEnumValue("Every Number Of Days")> OnEveryXDay = 2
    <Framework.Attributes.StringEnumValue("Selected Days Of Selected Weeks")> SelectedDaysSelectedWeeks = 3
    <Framework.Attributes.StringEnumValue("Selected Dates Of Every Month")> SelectedDatesEveyMonth = 4
    <Framework.Attributes.StringEnumValue("Selected Dates Of Every Month")> SelectedDatesEveryMonth = 4
    <Framework.Attributes.StringEnumValue("Selected Dates Of Selected Months")> SelectedDatesSelectedMonths = 5
    <Framework.Attributes.StringEnumValue("Every Week")> EveryWeek = 6
    <Framework.Attributes.StringEnumValue("Every Week")> OnEveryWeek = 6
    <Framework.Attributes.StringEnumValue("Every Number Of Weeks")> NumberOfWeeks = 7
    <Framework.Attributes.StringEnumValue("Every Number Of Weeks")> OnEveryXWeek = 7
    <Framework.Attributes.StringEnumValue("Selected Weeks Of Every Month")> SelectedWeeksEveyMonth = 8
    <Framework.Attributes.StringEnumValue("Selected Weeks Of Every Month")> SelectedWeeksEveryMonth = 8
    <Framework.Attributes.StringEnumValue("Selected Weeks Of Selected Months")> SelectedWeeksSelectedMonths = 9
    <Framework.Attributes.StringEnumValue("Every Month")> EveryMonth = 10
    <Framework.Attributes.StringEnumValue("Every Month")> OnEveryMonth = 10
    <Framework.Attributes.StringEnumValue("Every Number Of Months")> NumberOfMonths = 11
    <Framework.Attributes.StringEnumValue("Every Number Of Months")> OnEveryXMonth = 11
    <Framework.Attributes.StringEnumValue("Selected Months")> SelectedMonths = 12
End Enum
