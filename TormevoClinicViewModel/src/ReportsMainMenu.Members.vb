''' <summary>
''' The report categories the menu opens this screen on; each value is the ID of the category
''' preselected when the screen loads (the parameterless constructor preselects 3).
''' </summary>
Partial Public Class ReportsMainMenu

    Public Enum ReportCategoryEnum
        Participant = 1
        Vendor = 2
        Appointment = 3
        Food = 4
        Finance = 5
        Operations = 6
        Administration = 7
    End Enum

End Class
