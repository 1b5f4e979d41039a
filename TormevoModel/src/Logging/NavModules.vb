Namespace Tormevo.Logging
    ''' <summary>
    ''' The part of the program a log entry was written from; the log research screen shows its text.
    ''' </summary>
    Public Enum NavModules
        <Framework.Attributes.StringEnumValue("None")> None = 0
        <Framework.Attributes.StringEnumValue("No Module")> NoModule = 1
        <Framework.Attributes.StringEnumValue("Appointments")> Appointments = 2
        <Framework.Attributes.StringEnumValue("Scheduling")> Scheduling = 3
    End Enum
End Namespace
