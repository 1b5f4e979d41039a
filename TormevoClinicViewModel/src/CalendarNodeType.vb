''' <summary>
''' Node kinds where zero is Undefined, Summary is 1 and Resource is 2.
''' </summary>
Public Enum CalendarNodeType As Integer
    Undefined = 0
    Summary = 1
    Resource = 2
End Enum
